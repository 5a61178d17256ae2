Imports System.IO

Public Class MenuTests

    Private Shared ReadOnly ScoreFile As String = Path.Combine(MRLib.GetAPP_Path(), "Score")

    <Fact>
    Public Sub Start_TheTimerSlidesTheMenuButtonsInUnderTheSharewareLine()
        Using p As New Player
            Dim buttons() As MRPizzaX_Main.MRButton = Player.Peek(p, "MRB")
            p.ResetButtons()
            ' A Windows Forms timer ticks only while messages are pumped, so the loop calls
            ' DoEvents for 1.5 seconds rather than sleeping.
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Do While clock.ElapsedMilliseconds < 1500
                Application.DoEvents()
            Loop
            For i As Integer = 0 To 3
                Assert.Equal(95, buttons(i).X)
                Assert.True(buttons(i).Visible)
            Next
            Assert.True(p.WhiteIn(New Rectangle(0, 100, 480, 30)))
        End Using
    End Sub

    <Fact>
    Public Sub Scores_ListsTheScoreFileSorted_ReturnGoesBack()
        Using p As New Player
            ' Each line is score|level|date, the same form the game-over test finds at the start
            ' of the file.
            File.WriteAllLines(ScoreFile, {"300|2|1/1/2026", "900|5|2/1/2026", "100|1|3/1/2026"})
            p.Tap(200, 300)
            Assert.Equal(2, p.Screen)
            ' The list is ordered by score, highest first, not in file order.
            Assert.Equal({"900", "300", "100"}, From item As ListViewItem In p.LSCORE.Items Select item.Text)
            p.Frames(1)
            ' A frame must be drawn before the back buffer shows the list.
            Assert.True(p.WhiteIn(New Rectangle(19, 249, 100, 90)))
            ' Return, not Exit, is shown where the tap below goes back.
            Dim buttons() As MRPizzaX_Main.MRButton = Player.Peek(p, "MRB")
            Assert.Equal(buttons(5).TextureX.Picture.GetPixel(75, 25), p.Frame.GetPixel(83, 605))
            p.Tap(20, 600)
            Assert.Equal(0, p.Screen)
        End Using
    End Sub

    <Fact>
    Public Sub Information_ShowsTheText_ReturnGoesBackAndSavesTheSettings()
        Using p As New Player
            p.Tap(200, 400)
            Assert.Equal(3, p.Screen)
            p.Frames(1)
            Assert.True(p.WhiteIn(New Rectangle(0, 200, 480, 100)))
            p.Tap(20, 600)
            Assert.Equal(0, p.Screen)
            ' Going back from the information screen writes the settings file, which the
            ' constructor deleted.
            Assert.True(File.Exists(Path.Combine(MRLib.GetAPP_Path(), "MRmlSettings")))
        End Using
    End Sub

    <Fact>
    Public Sub Exit_ReleasesTheDeviceAndStopsTheTimer()
        Using p As New Player
            ' On the menu this point is Exit.
            p.Tap(20, 600)
            Assert.Null(Player.Peek(p, "MRDevice"))
            Assert.False(p.Timer1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ADDCheckScore_TakesAnyScoreWhileFewerThanTen_ThenOnlyOneThatBeatsTheLowest()
        Dim list As New ListView
        For score As Integer = 500 To 1400 Step 100
            MRSCores.ADDCheckScore(score, 1, list)
        Next
        ' 500 does not beat the lowest of the ten, which is also 500, so it is refused.
        MRSCores.ADDCheckScore(500, 1, list)
        Assert.Equal(10, list.Items.Count)
        ' 501 beats 500 and is added without the lowest being removed, so after sorting 501 is
        ' tenth and 500 eleventh.
        MRSCores.ADDCheckScore(501, 1, list)
        Assert.Equal(11, list.Items.Count)
        MRSCores.Sort_Values(list)
        Assert.Equal("1400", list.Items(0).Text)
        Assert.Equal("501", list.Items(9).Text)
    End Sub

    <Fact>
    Public Sub Load_Score_WithoutTheFileLeavesTheList()
        File.Delete(ScoreFile)
        Dim list As New ListView
        list.Items.Add("7")
        ' With no score file, Load_Score returns False and leaves the list as it was.
        Assert.False(MRSCores.Load_Score(list))
        Assert.Equal(1, list.Items.Count)
    End Sub

End Class
