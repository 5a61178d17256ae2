Imports Microsoft.WindowsMobile.DirectX.Direct3D

Module MRPizzaX_Main

    Sub Main()
        Dim MRForm As New PizzaX
        ' The form is run only when Direct3D and every texture came up; otherwise Close_Directx
        ' has already told the player and released what was made.
        If MRForm.InitializeGraphics() Then
            Application.Run(MRForm)
        End If
    End Sub

    ''' <summary>
    ''' A menu button: its rectangle on the 480x640 screen, whether it is drawn, and its texture.
    ''' </summary>
    Public Class MRButton
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public TextureX As Texture

        Public Sub SetButton(ByVal x1 As Integer, ByVal y1 As Integer, ByVal w1 As Integer, ByVal h1 As Integer, Optional ByVal visible1 As Boolean = True)
            X = x1
            Y = y1
            Width = w1
            Height = h1
            Visible = visible1
        End Sub
    End Class

End Module
