' Runs a full-screen Direct3D game form with a menu, a scores screen, an information screen, a
' licence-entry screen and a play screen, all drawn by one render routine. InitializeGraphics
' creates the device, sprites and fonts, then InitializeSoftware loads saved settings, builds the
' six buttons and loads textures onto them. Rendering is driven both by a 1 ms timer and by
' OnPaint, which invalidates itself, and GameRender reads the shared MainScreen value to choose
' what to draw while sliding menu buttons in or out. Mouse and key handlers change MainScreen,
' forward moves to the game object, and edit the licence string that LoadSettings and SaveSettings
' keep in a file. Failures in setup or rendering end in Close_Directx, which releases resources
' and exits the application.
Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D
Imports System.IO
Partial Friend Class PizzaX

    ''' <summary>
    ''' Every sprite, font and texture is created on this device, so Close_Directx disposes it only
    ''' after all of them.
    ''' </summary>
    Private MRDevice As Device = Nothing
    Private VBuffer As VertexBuffer = Nothing
    Private PParameters As New PresentParameters()
    ''' <summary>
    ''' MRsprite batches backgrounds, buttons and text each frame, while MRSPrite_Pizza is a second
    ''' batch begun only on screen 5 after MRsprite ends, so game pieces are drawn on top.
    ''' </summary>
    Private MRsprite As Sprite
    Private MRSPrite_Pizza As Sprite
    Private MRBackMenu As Texture 'Texture instance for background menu
    Private MRBackGame As Texture 'Texture instance for background game
    Private IMG_Surface As System.Drawing.Bitmap
    ''' <summary>
    ''' Indexes 0 to 3 are the menu buttons, 4 is Exit and 5 is Return, and Exit and Return share
    ''' one rectangle, so the current screen decides which of them is drawn and tested.
    ''' </summary>
    Private MRB(5) As MRPizzaX_Main.MRButton   ' variable with all buttons
    ''' <summary>
    ''' These three textures appear only on the licence screen: ButEmpty under each keypad key,
    ''' ButCanc for deleting a character and ButOK for confirming.
    ''' </summary>
    Private ButEmpty As Texture
    Private ButCanc As Texture
    Private ButOK As Texture
    
    ''' <summary>
    ''' Game object queried for grid cells, piece position and status, and drawn on screen 5.
    ''' </summary>
    Private MRG As New Game_Structure
    Private MRSpriteFlag As SpriteFlags
    Private d3dFont_Med As Font
    Private d3dFont_BIG As Font

    ''' <summary>
    ''' Set to 0 by ResetButtons and changed by the mouse handler and Check_out_Situation, while
    ''' rendering and clicks treat 1 exactly like 0.
    ''' </summary>
    Private MainScreen As Integer
    ' 0 Main
    ' 1 reserver
    ' 2 scores
    ' 3 information
    ' 4 licence
    ' 5 game

    Public Sub New()

        MyBase.New()

        InitializeComponent()
        Text = "CALVINEX PizzaX"
        MinimizeBox = False
        ' Maximized, borderless and without menu or control box, the form gives the Direct3D
        ' drawing the whole window.
        WindowState = FormWindowState.Maximized
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ControlBox = False     'MenuClick
        Menu = Nothing        'MenuClick
    End Sub

    ''' <summary>
    ''' Returns False when any step throws, after Close_Directx has already released resources and
    ''' asked the application to exit.
    ''' </summary>
    Public Function InitializeGraphics() As Boolean
        Try
            ' Now let's set up for a windowed mode application
            '
            PParameters.Windowed = True
            ' Discard suits this loop because GameRender clears and redraws the full frame before
            ' every Present.
            PParameters.SwapEffect = SwapEffect.Discard
            ' Ask for a depth buffer
            '
            PParameters.EnableAutoDepthStencil = True
            PParameters.AutoDepthStencilFormat = DepthFormat.D24X8

            ' Create our device
            '
            MRDevice = New Device(0, DeviceType.Default, Me, CreateFlags.None, PParameters)
            ' SourceAlpha with InvSourceAlpha blends by alpha, so a pixel with alpha 0.25 keeps
            ' 75% of what lies beneath it.
            MRDevice.RenderState.SourceBlend = Blend.SourceAlpha
            MRDevice.RenderState.DestinationBlend = Blend.InvSourceAlpha
            MRDevice.RenderState.AlphaBlendEnable = True
            ' Render state set in the reset handler is reapplied whenever the device is reset, and
            ' the direct call below applies it once for the freshly created device.
            AddHandler MRDevice.DeviceReset, AddressOf Me.OnResetDevice
            MRsprite = New Microsoft.WindowsMobile.DirectX.Direct3D.Sprite(MRDevice)
            MRSPrite_Pizza = New Microsoft.WindowsMobile.DirectX.Direct3D.Sprite(MRDevice)
            d3dFont_Med = New Font(MRDevice, New System.Drawing.Font("Tahoma", 10, FontStyle.Bold))
            d3dFont_BIG = New Font(MRDevice, New System.Drawing.Font("Tahoma", 16, FontStyle.Bold))
            OnCreateDevice(MRDevice, Nothing)
            ' The device is passed as sender because OnResetDevice casts sender to Device.
            OnResetDevice(MRDevice, Nothing)


            ' Runs only after the device exists, since every texture load needs MRDevice.
            InitializeSoftware()


        Catch oExcept As Exception

            Close_Directx()
            Return False
        End Try
        Return True
    End Function

    Public Sub InitializeSoftware()
        ' Button_Setup must run before Load_All_Textures because the textures are stored on the
        ' button instances it creates.
        LoadSettings()
        Button_Setup()
        Load_All_Textures()
    End Sub

    ''' <summary>
    ''' Each call turns a JPEG resource into a texture of the given size, and the sizes match the
    ''' rectangles in ResetButtons (300x90 menu buttons, 150x50 Exit and Return) and the licence
    ''' keypad boxes.
    ''' </summary>
    Public Sub Load_All_Textures()
        Try
            ' load Textures
            MRBackMenu = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Menu_Back, 480, 640, Imaging.ImageFormat.Jpeg)
            MRBackGame = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Game_Back, 480, 640, Imaging.ImageFormat.Jpeg) ' background
            ButEmpty = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_empty, 56, 55, Imaging.ImageFormat.Jpeg) ' btn for licence 
            ButCanc = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_canc, 56, 55, Imaging.ImageFormat.Jpeg)
            ButOK = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_OK, 116, 55, Imaging.ImageFormat.Jpeg)
            ' buttons screen menu
            MRB(0).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_new, 300, 90, Imaging.ImageFormat.Jpeg)
            MRB(1).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Scores, 300, 90, Imaging.ImageFormat.Jpeg)
            MRB(2).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_info, 300, 90, Imaging.ImageFormat.Jpeg)
            MRB(3).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_licenses, 300, 90, Imaging.ImageFormat.Jpeg)
            MRB(4).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Exit, 150, 50, Imaging.ImageFormat.Jpeg)
            MRB(5).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.menu_Return, 150, 50, Imaging.ImageFormat.Jpeg)
            MRG.Load_Game_sprite(MRDevice) ' all pieces game PizzaX


        Catch oExcept As Exception
            Close_Directx()

        End Try

    End Sub

    Public Sub Button_Setup()
        Dim MRT As Integer
        ' Create the button instances
        For MRT = 0 To 5
            MRB(MRT) = New MRPizzaX_Main.MRButton
        Next MRT
        ResetButtons()
        ' A 1 ms interval asks for a redraw on nearly every pass of the message loop, in addition
        ' to the OnPaint loop.
        Timer1.Enabled = True
        Timer1.Interval = 1

    End Sub

    ''' <summary>
    ''' Places buttons off-screen so GameRender slides them in: even indexes start at X = -205 and
    ''' odd ones at 395, and at 15 px per frame both reach X = 95 after 20 frames (-205 + 300 and
    ''' 395 - 300).
    ''' </summary>
    Public Sub ResetButtons()
        ' All buttons at main screen
        MainScreen = 0

        ' A Check_shareware result of -1 gives a three-row layout with the licence button hidden
        ' by the final False and Scores on the middle row, while any other result shows all four
        ' buttons on rows 140, 250, 360 and 470.
        If License.Check_shareware() <> -1 Then

            MRB(0).SetButton(-205, 140, 300, 90)            ' Start a new Game
            MRB(1).SetButton(395, 250, 300, 90)             ' Scores 
            MRB(2).SetButton(-205, 360, 300, 90)            ' Information 
            MRB(3).SetButton(395, 470, 300, 90)             ' Licence 
            MRB(4).SetButton(8, 580, 150, 50)               ' Back to main screen EXIT
            MRB(5).SetButton(8, 580, 150, 50)               ' Back to main screen constand 

        Else

            MRB(0).SetButton(-205, 140, 300, 90)            ' Start a new Game
            MRB(1).SetButton(395, 305, 300, 90)             ' Scores 
            MRB(2).SetButton(-205, 470, 300, 90)            ' Information 
            MRB(3).SetButton(395, 470, 300, 90, False)      ' invisible    Licence 
            MRB(4).SetButton(8, 580, 150, 50)               ' Back to main screen EXIT
            MRB(5).SetButton(8, 580, 150, 50)               ' Back to main screen constand 


        End If
    End Sub
    ''' <summary>
    ''' Shared shutdown path for errors, where mes is True and the message is shown, and for the
    ''' Exit button, which passes False. Each resource is disposed only if present and then set to
    ''' Nothing, so a partly finished load can still be released before Application.Exit ends the
    ''' program.
    ''' </summary>
    Public Sub Close_Directx(Optional ByVal mes As Boolean = True)
        If mes Then
            MsgBox("CALVINEX Pizzax needs more memory", MsgBoxStyle.Critical, "CALVINEX Pizza")
        End If
        If Not MRBackMenu Is Nothing Then MRBackMenu.Dispose()
        MRBackMenu = Nothing
        If Not MRBackGame Is Nothing Then MRBackGame.Dispose()
        MRBackGame = Nothing

        ' buttons Directx
        If Not ButEmpty Is Nothing Then
            ButEmpty.Dispose()
        End If
        ButEmpty = Nothing

        If Not ButCanc Is Nothing Then
            ButCanc.Dispose()
        End If
        ButCanc = Nothing

        If Not ButOK Is Nothing Then
            ButOK.Dispose()
        End If
        ButOK = Nothing

        ' Exceptions here are swallowed so the game sprites and the device below are still
        ' released when a button entry cannot be.
        Try
            Dim MRT As Integer
            ' Release the button instances
            For MRT = 0 To 5
                If Not MRB(MRT).TextureX Is Nothing Then
                    MRB(MRT).TextureX.Dispose()
                End If
                MRB(MRT) = Nothing
            Next MRT
        Catch oExcept As System.Exception
        End Try


        MRG.Unload_sprites()

        ' Disposed last because all textures, sprites and fonts were created on it.
        If Not MRDevice Is Nothing Then
            MRDevice.Dispose()
        End If
        MRDevice = Nothing
        Timer1.Enabled = False
        Application.Exit()
    End Sub
    Private Sub OnCreateDevice(ByVal sender As Object, ByVal e As EventArgs)
       
    End Sub


    ''' <summary>
    ''' Cull.None makes triangles of either winding visible, so sprite quads are never dropped by
    ''' culling.
    ''' </summary>
    Private Sub OnResetDevice(ByVal sender As Object, ByVal e As EventArgs)
        Dim resetDevice As Device = CType(sender, Device)
        resetDevice.RenderState.CullMode = Cull.None

    End Sub

    ''' <summary>
    ''' Rendering then invalidating requests another paint at once, which keeps redrawing
    ''' continuously alongside Timer1.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        GameRender()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Prevent EraseBackground
    End Sub
    ''' <summary>
    ''' One frame runs as: begin scene, clear to black, one alpha-blended batch for background,
    ''' screen content and buttons, the game batch on screen 5 only, then EndScene and Present. Any
    ''' exception stops the timer and shuts down through Close_Directx.
    ''' </summary>
    Public Sub GameRender()
        Try


            MRDevice.BeginScene()
            MRDevice.Clear(ClearFlags.Target, Color.Black, 1, 0)
            MRsprite.Begin(SpriteFlags.AlphaBlend)
            If MainScreen = 5 Then
                ' scroling background
                MRsprite.Draw(MRBackGame, Vector3.Empty, New Vector3(0, 0, 0), System.Drawing.Color.White.ToArgb())
            Else
                ' scroling background
                MRsprite.Draw(MRBackMenu, Vector3.Empty, New Vector3(0, 0, 0), System.Drawing.Color.White.ToArgb())
            End If
            Dim MRT As Integer
            ' The starting X values are 95 plus or minus 300, a multiple of 15, so each button
            ' lands exactly on 95 and then neither test moves it.
            If MainScreen = 0 Or MainScreen = 1 Then
                For MRT = 0 To 3
                    If MRB(MRT).X < 95 Then
                        MRB(MRT).X += 15
                    End If
                    If MRB(MRT).X > 95 Then MRB(MRT).X -= 15
                Next
                ' The notice appears only when License.ck1 returns False: a positive count shows
                ' the days left, zero shows the expired text and a negative value shows nothing.
                If Not License.ck1() Then
                    If License.Check_shareware() > 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware (" & License.Check_shareware() & " days left!)", New Rectangle(0, 100, 480, 60), DrawTextFormat.Center, Color.White)
                    ElseIf License.Check_shareware() = 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware version expired!!!", New Rectangle(0, 100, 480, 60), DrawTextFormat.Center, Color.White)
                    End If

                End If
            ElseIf MainScreen <> 5 Then
                ' From rest at 95, buttons leave at 45 px per frame: even ones move left and stop
                ' at -310 after 9 frames, the first value not above -305, and odd ones move right
                ' and stop at 500.
                For MRT = 0 To 3
                    If (MRT Mod 2) = 0 Then
                        If MRB(MRT).X > -305 Then MRB(MRT).X -= 45
                    Else
                        If MRB(MRT).X < 495 Then MRB(MRT).X += 45
                    End If
                Next

            End If
            Select Case MainScreen
                Case 2
                    'Scores
                    d3dFont_Med.DrawText(MRsprite, "SCORES", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)
                    Dim MRMax As Integer
                    ' At most the first ten rows of LSCORE are shown, and an empty list gives
                    ' MRMax = -1 so the loop draws nothing.
                    MRMax = LSCORE.Items.Count - 1
                    Dim MRS As String
                    If MRMax > 9 Then MRMax = 9
                    For MRT = 0 To MRMax
                        MRS = LSCORE.Items(MRT).SubItems(0).Text
                        ' Each field is drawn in dark blue shifted by 2 px and then in white at
                        ' its own spot, giving a drop shadow, and rows are 30 px apart, so row 3
                        ' draws white text at y = 249 + 90 = 339.
                        d3dFont_Med.DrawText(MRsprite, "Score:" & MRS, 21, 251 + MRT * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, "Score:" & MRS, 19, 249 + MRT * 30, Color.White)
                        MRS = LSCORE.Items(MRT).SubItems(1).Text
                        d3dFont_Med.DrawText(MRsprite, "Lev:" & MRS, 191, 251 + MRT * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, "Lev:" & MRS, 189, 249 + MRT * 30, Color.White)
                        MRS = LSCORE.Items(MRT).SubItems(2).Text
                        d3dFont_Med.DrawText(MRsprite, MRS, 321, 251 + MRT * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, MRS, 319, 249 + MRT * 30, Color.White)

                    Next MRT

                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), System.Drawing.Color.White.ToArgb())
                Case 3
                    ' Instruction
                    d3dFont_Med.DrawText(MRsprite, "Information", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)
                    ' Same 2 px dark blue shadow under the white information text.
                    d3dFont_Med.DrawText(MRsprite, My.Resources.String_information, New Rectangle(2, 202, 480, 400), DrawTextFormat.Center, Color.DarkBlue)
                    d3dFont_Med.DrawText(MRsprite, My.Resources.String_information, New Rectangle(0, 200, 480, 400), DrawTextFormat.Center, Color.White)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), System.Drawing.Color.White.ToArgb())
                Case 4
                    'Licence
                    d3dFont_BIG.DrawText(MRsprite, "License", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)
                    ' Shows the licence string typed so far, which License_manage edits on each
                    ' click.
                    d3dFont_BIG.DrawText(MRsprite, License.STR_License, New Rectangle(0, 190, 480, 60), DrawTextFormat.Center, Color.White)
                    Dim Button_p As Integer = 0

                    Dim MRS As String
                    Dim MRI As Integer
                    Dim MRJ As Integer
                    ' The keypad has 4 rows by 6 columns, 24 keys, where Button_p 0 to 9 label as
                    ' digits and 10 to 23 as letters from Chr(65), 'A', up to 'N'. The key at row
                    ' MRI and column MRJ has its top-left at (50 + 65*MRJ, 270 + 60*MRI): MRI = 1,
                    ' MRJ = 4 gives Button_p 10, label "A", at (310, 330). License_manage repeats
                    ' this geometry for hit testing, so both must change together.
                    For MRI = 0 To 3
                        For MRJ = 0 To 5

                            If Button_p < 10 Then
                                MRS = CStr(Button_p)
                            Else
                                MRS = CStr(Chr(65 + Button_p - 10))
                            End If
                            MRsprite.Draw(ButEmpty, Vector3.Empty, New Vector3(50 + (MRJ * 65), 270 + (MRI * 60), 0), System.Drawing.Color.White.ToArgb())
                            d3dFont_BIG.DrawText(MRsprite, MRS, New Rectangle(50 + (MRJ * 65), 270 + (MRI * 60), 55, 55), DrawTextFormat.Center, Color.Black)
                            Button_p += 1
                        Next
                    Next
                    ' Cancel at (50, 520) and OK at (320, 520) are hit-tested at the same
                    ' coordinates in License_manage.
                    MRsprite.Draw(ButCanc, Vector3.Empty, New Vector3(50, 520, 0), System.Drawing.Color.White.ToArgb())
                    MRsprite.Draw(ButOK, Vector3.Empty, New Vector3(320, 520, 0), System.Drawing.Color.White.ToArgb())
                    d3dFont_BIG.DrawText(MRsprite, "OK", New Rectangle(320, 520, 116, 55), DrawTextFormat.Center, Color.Black)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), System.Drawing.Color.White.ToArgb())
            End Select


            ' draw buttons
            If MainScreen < 5 Then

                ' MRB(5) is left out here, because the screens that need it draw it themselves.
                ' Exit (MRB(4)) shares Return's rectangle, so it is drawn only on screens 0 and 1.
                For MRT = 0 To 4
                    If MRB(MRT).visible And (MRT < 4 Or MainScreen < 2) Then

                        MRsprite.Draw(MRB(MRT).TextureX, Vector3.Empty, New Vector3(MRB(MRT).X, MRB(MRT).y, 0), System.Drawing.Color.White.ToArgb())
                    End If

                Next
            End If

            MRsprite.End()

            ' A separate batch begun after MRsprite.End keeps the game pieces above the background
            ' and text.
            If MainScreen = 5 Then
                MRSPrite_Pizza.Begin(SpriteFlags.AlphaBlend)
                MRG.PaintGame(MRSPrite_Pizza)
                MRSPrite_Pizza.End()

            End If

            ' all done rendering the scene, but it wasn't sent to the device yet
            MRDevice.EndScene()
            MRDevice.Present()
        Catch oExcept As Exception
            Timer1.Enabled = False


            Close_Directx()

        End Try
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        GameRender()

    End Sub


    ''' <summary>
    ''' Check_out_Situation reacts to the game status first, then keys only request moves: Tomove 1
    ''' means right and 2 means left. A move is requested only when none is pending (Tomove = 0) and
    ''' the target cell reads 0, and the game object carries it out.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Check_out_Situation()
        ' move right
        If e.KeyData = Keys.Right Then

            ' AndAlso keeps Get_Grid from being asked for column GridMax_X + 1.
            If MRG.Xpiz < MRG.GridMax_X AndAlso MRG.Get_Grid(MRG.Xpiz + 1, MRG.Ypiz) = 0 Then
                If MRG.Tomove = 0 Then

                    ' While the piece is dropping, the cell diagonally below must also be empty:
                    ' moving right from (3, 5) needs both (4, 5) and (4, 6) to read 0.
                    If MRG.dropping = 0 Then
                        MRG.Tomove = 1
                    Else

                        If MRG.Get_Grid(MRG.Xpiz + 1, MRG.Ypiz + 1) = 0 Then
                            MRG.Tomove = 1
                        End If
                    End If
                End If
            End If
        End If

        ' move left
        If e.KeyData = Keys.Left Then

            ' The lower bound 0 mirrors GridMax_X, and AndAlso stops Get_Grid from being called
            ' with column -1.
            If MRG.Xpiz > 0 AndAlso MRG.Get_Grid(MRG.Xpiz - 1, MRG.Ypiz) = 0 Then
                If MRG.Tomove = 0 Then

                    If MRG.dropping = 0 Then
                        MRG.Tomove = 2
                    Else
                        If MRG.Get_Grid(MRG.Xpiz - 1, MRG.Ypiz + 1) = 0 Then
                            MRG.Tomove = 2
                        End If
                    End If
                End If

            End If
        End If

        If e.KeyData = Keys.Down Then

            ' A fast drop is requested only once the piece row is above 0.
            If MRG.Ypiz > 0 Then
                MRG.Fast_Down()
            End If
        End If

        ' F23 is treated as the pause key.
        If e.KeyData = Keys.F23 Then
            ' pause
            MRG.Set_Pause()
        End If


    End Sub

    ''' <summary>
    ''' Renders first, then hit-tests against the current MainScreen. On screens 0 and 1 buttons 0
    ''' to 4 are tested in index order and the first hit ends the handler, so Return, which shares
    ''' Exit's rectangle, is never tested there.
    ''' </summary>
    Private Sub PGame_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown


        Dim X As Integer = e.X
        Dim Y As Integer = e.Y
        GameRender()

        Dim MRT As Integer
        If MainScreen = 0 Or MainScreen = 1 Then
            ' menu main
            For MRT = 0 To 4
                If License.MR_CheckRect(X, Y, MRB(MRT).X, MRB(MRT).y, MRB(MRT).X + MRB(MRT).width, MRB(MRT).y + MRB(MRT).Height) Then
                    Select Case MRT
                        Case 0
                            If True Then
                                ' With a shareware count of zero, New Game opens the licence
                                ' screen instead of starting play.
                                If License.Check_shareware() = 0 Then
                                    MainScreen = 4
                                    GameRender()
                                Else
                                    MainScreen = 5
                                    MRG.Start_Game()
                                End If
                            End If
                        Case 1
                            ' Scores
                            MRSCores.Load_Score(LSCORE)
                            ' LSCORE is refilled each time the screen opens, before GameRender
                            ' reads it.
                            MainScreen = 2
                            GameRender()
                        Case 2
                            ' Information
                            MainScreen = 3
                            GameRender()
                        Case 3
                            MainScreen = 4                           ' Licence
                            GameRender()
                        Case 4
                            ' Passing False closes without the memory message.
                            Me.Close_Directx(False)
                    End Select

                    Exit Sub

                End If
            Next MRT
        End If
        Select Case MainScreen

            Case 2
                If License.MR_CheckRect(X, Y, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    ' Back to main
                    ResetButtons()
                    GameRender()
                End If

            Case 3
                If License.MR_CheckRect(X, Y, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    ' Back to main
                    ResetButtons()
                    ' Returning from Information and Licence saves settings, while returning from
                    ' Scores does not.
                    SaveSettings()
                    GameRender()

                End If
            Case 4
                If License.MR_CheckRect(X, Y, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    ' Back to main
                    ResetButtons()
                    SaveSettings()
                    GameRender()

                Else
                    ' On the licence screen, any click outside Return goes to keypad handling.
                    License_manage(X, Y)
                End If


            Case 5
                '  game

                ' Exit 
                If MRG.Get_GameStatus = 6 Then
                    ' When the game status is 6, any click calls Set_Pause before the fixed pause
                    ' and exit areas are checked.
                    MRG.Set_Pause()
                End If
                Check_out_Situation()
                ' pause button
                If License.MR_CheckRect(X, Y, 395, 540, 470, 565) Then
                    ' The pause area is the rectangle from (395, 540) to (470, 565), and the exit
                    ' area below it runs from (395, 605) to (470, 630).
                    MRG.Set_Pause()

                End If
                ' Exit Game <<--
                If License.MR_CheckRect(X, Y, 395, 605, 470, 630) Then
                    ' ResetButtons sets MainScreen to 0 and moves the menu buttons off-screen so
                    ' they slide back in.
                    ResetButtons()
                    GameRender()

                End If
        End Select

    End Sub
    ''' <summary>
    ''' Status 4 with a counter below 10 switches to the main screen without calling ResetButtons,
    ''' so the buttons slide in from wherever they are, and status 3 starts the next level. It is
    ''' called from the key and mouse handlers, not from rendering.
    ''' </summary>
    Public Sub Check_out_Situation()
        If MRG.Get_GameStatus = 4 AndAlso MRG.GameStatus_counter < 10 Then


            MainScreen = 0

            Exit Sub
        End If
        If MRG.Get_GameStatus = 3 Then

            MRG.NewLevel()
        End If
    End Sub
    ''' <summary>
    ''' Maps a click to a keypad key with the same geometry as GameRender and appends that key's
    ''' label to STR_License. Keys are 55 px wide on a 65 px step and 55 px tall on a 60 px step, so
    ''' they never overlap and at most one label is appended per click.
    ''' </summary>
    Public Sub License_manage(ByVal XO As Integer, ByVal YO As Integer)
        Dim Button_p As Integer = 0
        Dim MRS As String
        Dim MRI As Integer
        Dim MRJ As Integer
        For MRI = 0 To 3
            For MRJ = 0 To 5

                If Button_p < 10 Then
                    MRS = CStr(Button_p)
                Else
                    MRS = CStr(Chr(65 + Button_p - 10))
                End If

                If License.MR_CheckRect(XO, YO, 50 + (MRJ * 65), 270 + (MRI * 60), 50 + (MRJ * 65) + 55, 270 + (MRI * 60) + 55) Then
                    License.STR_License += MRS
                End If
                Button_p += 1
            Next
        Next
        ' Cancel removes the last character and does nothing when the string is empty.
        If License.MR_CheckRect(XO, YO, 50, 520, 50 + 55, 520 + 55) Then
            If Not License.STR_License = "" Then
                License.STR_License = License.STR_License.Remove(License.STR_License.Length - 1, 1)
            End If
        End If
        ' OK saves and returns to the menu, while any other click trims to 14 characters, so a
        ' 15th key press is appended and then removed: 14 characters plus "7" goes back to the
        ' same 14.
        If License.MR_CheckRect(XO, YO, 320, 520, 320 + 116, 520 + 55) Then
            SaveSettings()
            ResetButtons()
            GameRender()
        Else
            If Not License.STR_License = "" Then
                If License.STR_License.Length > 14 Then
                    License.STR_License = License.STR_License.Remove(14, License.STR_License.Length - 14)
                End If

            End If
            GameRender()
        End If

    End Sub
    ''' <summary>
    ''' Reads "key|value" lines from MRmlSettings in the application folder, where only the License
    ''' key is used and the last matching line wins. STR_License is cleared first, so a missing file
    ''' leaves it empty.
    ''' </summary>
    Public Sub LoadSettings()
        Dim appPath As String = MRLib.GetAPP_Path()
        Dim SettingsFile As String = appPath & "\MRmlSettings"
        License.STR_License = ""
        If Not File.Exists(SettingsFile) Then Exit Sub

        Dim sw As New StreamReader(SettingsFile)
        Dim s As String
        Dim parts() As String
        While Not sw.EndOfStream
            s = sw.ReadLine
            parts = s.Split("|"c)
            If parts(0) = "License" Then
                License.STR_License = parts(1)
            End If
        End While
        sw.Close()


    End Sub
    ''' <summary>
    ''' Deletes the file and rewrites it with a single License line, so any other lines that were in
    ''' it are lost.
    ''' </summary>
    Public Sub SaveSettings()
        Dim appPath As String = MRLib.GetAPP_Path()
        Dim SettingsFile As String = appPath & "\MRmlSettings"

        If File.Exists(SettingsFile) Then File.Delete(SettingsFile)
        Dim sw As New StreamWriter(SettingsFile)
        sw.WriteLine("License|" & License.STR_License)
        sw.Close()

    End Sub

    Private Sub PizzaX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
