Imports System.IO
Imports System.Reflection
Imports Microsoft.WindowsMobile.DirectX.Direct3D

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' PizzaX as Sub Main makes it, on the phone's 480x640 screen, driven by a player's taps and keys.
''' </summary>
Friend Class Player
    Inherits MR_PizzaX.PizzaX

    Public Sub New()
        ClientSize = New Size(480, 640)
        File.Delete(Path.Combine(MRLib.GetAPP_Path(), "Score"))
        File.Delete(Path.Combine(MRLib.GetAPP_Path(), "MRmlSettings"))
        Assert.True(InitializeGraphics())
        Frames(20)
    End Sub

    ''' <summary>A disposed form's timer would go on rendering in a later test's DoEvents.</summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Timer1.Enabled = False
        MyBase.Dispose(disposing)
    End Sub

    Public Sub Tap(ByVal x As Integer, ByVal y As Integer)
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Public Sub Press(ByVal key As Keys)
        OnKeyDown(New KeyEventArgs(key))
    End Sub

    Public Sub Frames(ByVal count As Integer)
        For i As Integer = 1 To count
            GameRender()
        Next
    End Sub

    Public ReadOnly Property Screen As Integer
        Get
            Return Peek(Me, "MainScreen")
        End Get
    End Property

    Public ReadOnly Property Game As Game_Structure
        Get
            Return Peek(Me, "MRG")
        End Get
    End Property

    ''' <summary>The frame shown last.</summary>
    Public ReadOnly Property Frame As Bitmap
        Get
            Return CType(Peek(Me, "MRDevice"), Device).BackBuffer
        End Get
    End Property

    ''' <summary>Whether any pixel of the frame shown last is white inside the rectangle.</summary>
    Public Function WhiteIn(ByVal area As Rectangle) As Boolean
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If Frame.GetPixel(x, y).ToArgb() = Color.White.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>A private field of PizzaX or Game_Structure.</summary>
    Public Shared Function Peek(ByVal owner As Object, ByVal name As String) As Object
        Return Field(owner, name).GetValue(owner)
    End Function

    Public Shared Sub Poke(ByVal owner As Object, ByVal name As String, ByVal value As Object)
        Field(owner, name).SetValue(owner, value)
    End Sub

    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As FieldInfo
        Dim type As Type = owner.GetType()
        If type Is GetType(Player) Then type = type.BaseType
        Return type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
    End Function
End Class
