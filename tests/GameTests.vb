Imports System.IO

Public Class GameTests

    ''' <summary>New Game tapped on the menu: a first piece at the top of column 2.</summary>
    Private Shared Function NewGame() As Player
        Dim p As New Player
        ' Screen 5 is the game screen; when the trial has run out, the licence tests show this
        ' same tap opens the licence pad instead.
        p.Tap(200, 180)
        Assert.Equal(5, p.Screen)
        Return p
    End Function

    ''' <summary>
    ''' Peek hands back the game's own array rather than a copy, so the tests' writes through it
    ''' change the grid the game plays on.
    ''' </summary>
    Private Shared Function Grid(ByVal game As Game_Structure) As Integer(,)
        Return Player.Peek(game, "Grid")
    End Function

    <Fact>
    Public Sub Play_RightSlidesThePieceOneColumn_ItLands_DownDropsTheNext()
        Using p As Player = NewGame()
            Dim game As Game_Structure = p.Game
            ' Setting Piece fixes the kind New_Piece drew at random. Column 3 alternates 3 and 2
            ' from row 1 down, so it holds no run of three.
            Player.Poke(game, "Piece", 1)
            For y As Integer = 1 To 9
                Grid(game)(3, y) = 2 + y Mod 2
            Next
            p.Press(Keys.Right)
            ' A slide adds 15 pixels a frame, so 4 frames reach the 60-pixel cell and move the
            ' piece to column 3. Advance skips the fall while sliding.
            p.Frames(4)
            Assert.Equal(3, game.Xpiz)
            Assert.Equal(0, game.Tomove)
            ' With dropping at 0 and (3, 1) filled, this frame lands the piece at (3, 0).
            ' New_Piece then starts the next one in column 2.
            p.Frames(1)
            Assert.Equal(1, game.Get_Grid(3, 0))
            Assert.Equal(2, game.Xpiz)
            Assert.Equal(0, game.Ypiz)

            Player.Poke(game, "Piece", 4)
            ' At level 1 the piece falls 1 + 1 = 2 pixels a frame. The first 30 frames take it one
            ' 60-pixel row down, and the last 10 leave it 20 pixels below row 1.
            p.Frames(40)
            Assert.Equal(1, game.Ypiz)
            p.Press(Keys.Down)
            Assert.Equal(4, game.Get_Grid(2, 9))
            Assert.Equal(0, game.Ypiz)
        End Using
    End Sub

    <Fact>
    Public Sub ThreeAlikeInARowOrColumnClear_PiecesAboveFall_TwoStay()
        Using p As Player = NewGame()
            Dim game As Game_Structure = p.Game
            Dim cells As Integer(,) = Grid(game)
            ' The piece landing at (2, 9) completes 1, 1, 1 in row 9. The 3 above (0, 9) then
            ' falls into the freed cell, and 3 pieces × 10 × level 1 give 30.
            cells(0, 9) = 1
            cells(1, 9) = 1
            cells(0, 8) = 3
            Player.Poke(game, "Piece", 1)
            game.Fast_Down()
            Assert.Equal(3, cells(0, 9))
            Assert.Equal(0, cells(0, 8))
            Assert.Equal(0, cells(1, 9))
            Assert.Equal(0, cells(2, 9))
            Assert.Equal(30, Player.Peek(game, "Score"))

            Player.Poke(game, "Piece", 3)
            game.Xpiz = 1
            ' Row 9 now holds 3, 3 in columns 0 and 1. Two alike clear nothing.
            game.Fast_Down()
            Assert.Equal(3, cells(1, 9))

            ' The piece stops at (4, 7) on these two, making three 2s in column 4. Those 3 pieces
            ' add 30 more.
            cells(4, 9) = 2
            cells(4, 8) = 2
            Player.Poke(game, "Piece", 2)
            game.Xpiz = 4
            game.Fast_Down()
            Assert.Equal(0, cells(4, 9))
            Assert.Equal(60, Player.Peek(game, "Score"))
        End Using
    End Sub

    <Fact>
    Public Sub TwentyClearedCompleteTheLevel_AKeyStartsTheNextOnAnEmptyGrid()
        Using p As Player = NewGame()
            Dim game As Game_Structure = p.Game
            Dim cells As Integer(,) = Grid(game)
            ' 18 plus the 3 this landing clears reaches 20, so Land sets status 3 instead of
            ' making a new piece.
            Player.Poke(game, "Cleared", 18)
            cells(0, 9) = 1
            cells(1, 9) = 1
            ' This lone piece shows that the next level empties the grid.
            cells(5, 9) = 4
            Player.Poke(game, "Piece", 1)
            game.Fast_Down()
            Assert.Equal(3, game.Get_GameStatus())
            p.Press(Keys.Up)
            Assert.Equal(1, game.Get_GameStatus())
            Assert.Equal(0, cells(5, 9))
            Assert.Equal(2, Player.Peek(game, "Level"))
        End Using
    End Sub

    <Fact>
    Public Sub AFilledEntryCellEndsTheGame_TheScoreIsSaved_ATapAfterTheCounterReturnsToTheMenu()
        Using p As Player = NewGame()
            Dim game As Game_Structure = p.Game
            For y As Integer = 1 To 9
                ' Column 2 alternates 2 and 1 below the entry cell. The piece lands at (2, 0) with
                ' no run, so the next piece finds that cell filled.
                Grid(game)(2, y) = 1 + y Mod 2
            Next
            Player.Poke(game, "Piece", 3)
            Player.Poke(game, "Score", 120)
            ' In this one frame Advance ends the game and PaintGame then lowers the counter from
            ' 150 to 149.
            p.Frames(1)
            Assert.Equal(4, game.Get_GameStatus())
            Assert.StartsWith("120|1|", File.ReadAllLines(Path.Combine(MRLib.GetAPP_Path(), "Score"))(0))
            ' At 149 the tap leaves the game screen up. Once the counter is set to 10, the same
            ' tap goes to the menu.
            p.Tap(200, 300)
            Assert.Equal(5, p.Screen)
            game.GameStatus_counter = 10
            p.Tap(200, 300)
            Assert.Equal(0, p.Screen)
        End Using
    End Sub

    <Fact>
    Public Sub PauseStopsTheFall_ATapResumes_ExitGameGoesBackToTheMenu()
        Using p As Player = NewGame()
            Dim game As Game_Structure = p.Game
            ' This point is inside the 75x25 pause button that PaintGame draws at (395, 540).
            p.Tap(400, 550)
            Assert.Equal(6, game.Get_GameStatus())
            Dim fallen As Integer = game.dropping
            ' Advance runs only at status 1, so dropping does not change while paused.
            p.Frames(5)
            Assert.Equal(fallen, game.dropping)
            p.Tap(200, 300)
            Assert.Equal(1, game.Get_GameStatus())
            p.Press(Keys.F23)
            Assert.Equal(6, game.Get_GameStatus())
            ' This point is inside the exit button drawn at (395, 605).
            p.Tap(400, 610)
            Assert.Equal(0, p.Screen)
        End Using
    End Sub

End Class
