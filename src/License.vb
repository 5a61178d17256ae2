Imports Microsoft.Win32

Module License

    ''' <summary>The key as typed on the licence pad, kept in MRmlSettings.</summary>
    Public STR_License As String = ""

    ''' <summary>The pad's 24 symbols, in the order its keys are drawn.</summary>
    Private Const Symbols As String = "0123456789ABCDEFGHIJKLMN"
    Private Const TrialDays As Integer = 30
    ''' <summary>Where the first run's date is kept, apart from MRmlSettings, which SaveSettings rewrites.</summary>
    Private Const TrialKey As String = "Software\CALVINEX\PizzaX"

    Public Function MR_CheckRect(ByVal x As Integer, ByVal y As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Boolean
        Return x >= x1 AndAlso x <= x2 AndAlso y >= y1 AndAlso y <= y2
    End Function

    ''' <summary>
    ''' A key is 14 pad symbols; the last two are a checksum of the first twelve.
    ''' </summary>
    Public Function ck1() As Boolean
        If STR_License.Length <> 14 Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To 13
            If Symbols.IndexOf(STR_License(i)) < 0 Then Return False
        Next
        For i As Integer = 0 To 11
            sum = (sum * 7 + Symbols.IndexOf(STR_License(i)) * (i + 5)) Mod 576
        Next
        Return STR_License.Substring(12) = Symbols(sum \ 24) & Symbols(sum Mod 24)
    End Function

    ''' <summary>
    ''' -1 with a valid key; otherwise the days left of the trial counted from the first run, 0 once
    ''' it has run out.
    ''' </summary>
    Public Function Check_shareware() As Integer
        If ck1() Then Return -1
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(TrialKey)
        Dim firstRun As String = CStr(key.GetValue("FirstRun", ""))
        If firstRun = "" Then
            firstRun = CStr(Date.Today.Ticks)
            key.SetValue("FirstRun", firstRun)
        End If
        key.Close()
        Return Math.Max(0, TrialDays - (Date.Today - New Date(CLng(firstRun))).Days)
    End Function

End Module
