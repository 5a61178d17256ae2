Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D

''' <summary>
''' The game: a grid of 6 columns by 10 rows of 60-pixel cells that pieces of 4 kinds fall into.
''' Three or more of one kind in a row or column clear; a level ends after LevelPieces are cleared;
''' the game is over when a new piece finds its entry cell filled.
''' </summary>
Class Game_Structure
    ' GameStatus: 0 not started, 1 playing, 3 level complete, 4 game over, 6 paused

    Private Const Cell As Integer = 60
    Private Const Kinds As Integer = 4
    Private Const LevelPieces As Integer = 20
    Private Const StatusFrames As Integer = 150
    ' Top left corner of the grid on the 480x640 screen
    Private Const GridLeft As Integer = 15
    Private Const GridTop As Integer = 20

    Public ReadOnly GridMax_X As Integer = 5
    Private ReadOnly GridMax_Y As Integer = 9
    ' 0 empty, else the kind of the piece that lies there
    Private ReadOnly Grid(,) As Integer = New Integer(GridMax_X, GridMax_Y) {}

    ' The falling piece: its column and row, its kind, the pixels it has fallen below row Ypiz and
    ' slid toward the next column; Tomove 1 slides it right, 2 left.
    Public Xpiz As Integer
    Public Ypiz As Integer
    Public dropping As Integer
    Public Tomove As Integer
    Private Piece As Integer
    Private Sliding As Integer

    Private GameStatus As Integer
    Public GameStatus_counter As Integer
    Private Score As Integer
    Private Level As Integer
    Private Cleared As Integer
    Private ReadOnly HighScores As New ListView
    Private ReadOnly Dice As New Random

    Private Pizza As Texture
    Private ButPause As Texture
    Private ButExit As Texture
    Private GameFont As Font

    Public Function Get_Grid(ByVal x As Integer, ByVal y As Integer) As Integer
        Return Grid(x, y)
    End Function

    Public Function Get_GameStatus() As Integer
        Return GameStatus
    End Function

    Public Sub Start_Game()
        Score = 0
        Level = 0
        NewLevel()
    End Sub

    ''' <summary>
    ''' The next level starts on an empty grid.
    ''' </summary>
    Public Sub NewLevel()
        Level += 1
        Cleared = 0
        Array.Clear(Grid, 0, Grid.Length)
        GameStatus = 1
        New_Piece()
    End Sub

    Public Sub Set_Pause()
        If GameStatus = 1 Then
            GameStatus = 6
        ElseIf GameStatus = 6 Then
            GameStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Drops the piece at once onto the lowest free cell of its column.
    ''' </summary>
    Public Sub Fast_Down()
        If GameStatus <> 1 Or Tomove <> 0 Then Exit Sub
        Do While Ypiz < GridMax_Y AndAlso Grid(Xpiz, Ypiz + 1) = 0
            Ypiz += 1
        Loop
        dropping = 0
        Land()
    End Sub

    Private Sub New_Piece()
        Xpiz = GridMax_X \ 2
        Ypiz = 0
        dropping = 0
        Tomove = 0
        Sliding = 0
        Piece = Dice.Next(1, Kinds + 1)
        If Grid(Xpiz, Ypiz) <> 0 Then
            ' Game over: the score is offered to the high-score list
            GameStatus = 4
            GameStatus_counter = StatusFrames
            MRSCores.Load_Score(HighScores)
            MRSCores.ADDCheckScore(Score, Level, HighScores)
            MRSCores.Save_Score(HighScores)
        End If
    End Sub

    ''' <summary>
    ''' One frame of play: a slide goes on, else the piece falls, faster each level, and lands on
    ''' the bottom row or on a filled cell.
    ''' </summary>
    Private Sub Advance()
        If Tomove <> 0 Then
            Sliding += 15
            If Sliding >= Cell Then
                If Tomove = 1 Then Xpiz += 1 Else Xpiz -= 1
                Sliding = 0
                Tomove = 0
            End If
        ElseIf dropping = 0 AndAlso (Ypiz = GridMax_Y OrElse Grid(Xpiz, Ypiz + 1) <> 0) Then
            Land()
        Else
            dropping += 1 + Level
            If dropping >= Cell Then
                Ypiz += 1
                dropping = 0
            End If
        End If
    End Sub

    Private Sub Land()
        Grid(Xpiz, Ypiz) = Piece
        Dim found As Integer = Clear_Runs()
        Do While found > 0
            Cleared += found
            Score += found * 10 * Level
            found = Clear_Runs()
        Loop
        If Cleared >= LevelPieces Then
            GameStatus = 3
            GameStatus_counter = StatusFrames
        Else
            New_Piece()
        End If
    End Sub

    ''' <summary>
    ''' Clears every run of three or more of one kind in a row or column, lets the pieces above
    ''' fall, and returns how many pieces went.
    ''' </summary>
    Private Function Clear_Runs() As Integer
        Dim marked(GridMax_X, GridMax_Y) As Boolean
        Dim x, y, i, n, count As Integer
        For x = 0 To GridMax_X
            For y = 0 To GridMax_Y
                If Grid(x, y) <> 0 Then
                    n = Run_Length(x, y, 1, 0)
                    For i = 0 To n - 1
                        If n >= 3 Then marked(x + i, y) = True
                    Next
                    n = Run_Length(x, y, 0, 1)
                    For i = 0 To n - 1
                        If n >= 3 Then marked(x, y + i) = True
                    Next
                End If
            Next
        Next
        For x = 0 To GridMax_X
            Dim bottom As Integer = GridMax_Y
            For y = GridMax_Y To 0 Step -1
                If marked(x, y) Then
                    count += 1
                ElseIf Grid(x, y) <> 0 Then
                    Grid(x, bottom) = Grid(x, y)
                    bottom -= 1
                End If
            Next
            For y = bottom To 0 Step -1
                Grid(x, y) = 0
            Next
        Next
        Return count
    End Function

    Private Function Run_Length(ByVal x As Integer, ByVal y As Integer, ByVal dx As Integer, ByVal dy As Integer) As Integer
        Dim n As Integer = 1
        Do While x + dx * n <= GridMax_X AndAlso y + dy * n <= GridMax_Y AndAlso Grid(x + dx * n, y + dy * n) = Grid(x, y)
            n += 1
        Loop
        Return n
    End Function

    ''' <summary>
    ''' One frame: while playing the game advances, then the grid, the falling piece, the buttons,
    ''' the score and the status are drawn.
    ''' </summary>
    Public Sub PaintGame(ByVal MRSprite As Sprite)
        If GameStatus = 1 Then Advance()
        If (GameStatus = 3 Or GameStatus = 4) AndAlso GameStatus_counter > 0 Then GameStatus_counter -= 1

        Dim x, y As Integer
        For x = 0 To GridMax_X
            For y = 0 To GridMax_Y
                If Grid(x, y) <> 0 Then Draw_Piece(MRSprite, Grid(x, y), GridLeft + x * Cell, GridTop + y * Cell)
            Next
        Next
        If GameStatus = 1 Or GameStatus = 6 Then
            x = GridLeft + Xpiz * Cell + If(Tomove = 2, -Sliding, Sliding)
            Draw_Piece(MRSprite, Piece, x, GridTop + Ypiz * Cell + dropping)
        End If
        MRSprite.Draw(ButPause, Vector3.Empty, New Vector3(395, 540, 0), Color.White.ToArgb())
        MRSprite.Draw(ButExit, Vector3.Empty, New Vector3(395, 605, 0), Color.White.ToArgb())
        GameFont.DrawText(MRSprite, "Score:" & Score, 390, 20, Color.White)
        GameFont.DrawText(MRSprite, "Lev:" & Level, 390, 50, Color.White)
        Select Case GameStatus
            Case 3
                GameFont.DrawText(MRSprite, "Level complete!", New Rectangle(0, 290, 480, 60), DrawTextFormat.Center, Color.White)
            Case 4
                GameFont.DrawText(MRSprite, "Game over", New Rectangle(0, 290, 480, 60), DrawTextFormat.Center, Color.White)
            Case 6
                GameFont.DrawText(MRSprite, "Pause", New Rectangle(0, 290, 480, 60), DrawTextFormat.Center, Color.White)
        End Select
    End Sub

    Private Sub Draw_Piece(ByVal MRSprite As Sprite, ByVal kind As Integer, ByVal x As Integer, ByVal y As Integer)
        MRSprite.Draw(Pizza, New Rectangle((kind - 1) * Cell, 0, Cell, Cell), Vector3.Empty, New Vector3(x, y, 0), Color.White.ToArgb())
    End Sub

    Public Sub Load_Game_sprite(ByVal MRDevice As Device)
        Pizza = MRLib.Load_Texture_Stream_Transparent(MRDevice, My.Resources.Sprite_Pizza, Cell * Kinds, Cell, Imaging.ImageFormat.Png)
        ButPause = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Pause, 75, 25, Imaging.ImageFormat.Jpeg)
        ButExit = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Exit_lit, 75, 25, Imaging.ImageFormat.Jpeg)
        GameFont = New Font(MRDevice, New System.Drawing.Font("Tahoma", 12, FontStyle.Bold))
    End Sub

    ''' <summary>
    ''' Releases the textures; safe before anything was loaded.
    ''' </summary>
    Public Sub Unload_sprites()
        If Pizza IsNot Nothing Then Pizza.Dispose()
        If ButPause IsNot Nothing Then ButPause.Dispose()
        If ButExit IsNot Nothing Then ButExit.Dispose()
        Pizza = Nothing
        ButPause = Nothing
        ButExit = Nothing
    End Sub

End Class
