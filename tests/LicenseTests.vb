Imports Microsoft.Win32

Public Class LicenseTests

    ''' <summary>Taps the pad's key for symbol n (0 to 9, then A to N).</summary>
    Private Shared Sub PadKey(ByVal p As Player, ByVal n As Integer)
        ' Keys are laid out six to a row, 65 pixels apart, with rows 60 pixels apart from (70,
        ' 290). N, symbol 23, is in column 5 of row 3, so it is tapped at (395, 470).
        p.Tap(70 + (n Mod 6) * 65, 290 + (n \ 6) * 60)
    End Sub

    <Fact>
    Public Sub Pad_AppendsCancelsKeeps14_OKSavesAKeyThatLoadSettingsReads()
        Using p As New Player
            p.Tap(200, 500)
            Assert.Equal(4, p.Screen)
            PadKey(p, 1)
            PadKey(p, 23)
            Assert.Equal("1N", License.STR_License)
            p.Tap(60, 530)
            Assert.Equal("1", License.STR_License)
            ' Fifteen taps add only thirteen A's, because the pad keeps at most 14 symbols.
            For i As Integer = 1 To 15
                PadKey(p, 10)
            Next
            Assert.Equal("1AAAAAAAAAAAAA", License.STR_License)
            Assert.False(License.ck1())
            p.Tap(330, 530)
            Assert.Equal(0, p.Screen)
            License.STR_License = ""
            p.LoadSettings()
            Assert.Equal("1AAAAAAAAAAAAA", License.STR_License)
        End Using
        License.STR_License = ""
    End Sub

    <Theory>
    <InlineData("1234567890ABCD")>
    <InlineData("1234567890ABCZ")>
    <InlineData("")>
    <InlineData("1234567")>
    Public Sub WrongEmptyAndShortKeysAreRefused(ByVal key As String)
        ' Z is not among the 24 symbols, and the empty and 7-symbol keys fail the length check.
        ' The first key can fail only the checksum.
        License.STR_License = key
        Assert.False(License.ck1())
        ' Without a valid key Check_shareware gives the days left, 0 or more. It also stores today
        ' in the registry as the first run if none is kept.
        Assert.NotEqual(-1, License.Check_shareware())
        License.STR_License = ""
    End Sub

    Private Shared Function TrialKey() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\CALVINEX\PizzaX")
    End Function

    <Fact>
    Public Sub Trial_30DaysFromTheFirstRun_ThenNewGameOpensThePad()
        ' The real first-run value is kept here and put back in Finally.
        Dim saved As Object = TrialKey().GetValue("FirstRun")
        Try
            TrialKey().DeleteValue("FirstRun", False)
            ' With no first run stored, today is stored, no days have passed, and all 30 remain.
            Assert.Equal(30, License.Check_shareware())
            TrialKey().SetValue("FirstRun", CStr(Date.Today.AddDays(-31).Ticks))
            ' 30 − 31 = −1, which Math.Max raises to 0.
            Assert.Equal(0, License.Check_shareware())
            Using p As New Player
                p.Tap(200, 180)
                Assert.Equal(4, p.Screen)
            End Using
        Finally
            If saved Is Nothing Then TrialKey().DeleteValue("FirstRun", False) Else TrialKey().SetValue("FirstRun", saved)
        End Try
    End Sub

End Class
