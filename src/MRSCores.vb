' Keeps a high-score table in a ListView and saves it to a Score file beside the assembly, one
' line per row as score|level|date. Load_Score fills the list from the file, and Save_Score writes
' it back. Both call Sort_Values, so rows are ordered by descending score. ADDCheckScore only
' appends rows, so the order comes from the next sort or save.
Imports System.IO
Module MRSCores
    Function Load_Score(ByRef lx As ListView) As Boolean
        Dim APPPATH As String = GetAPP_Path()
        Dim PathLoad As String = ""


        Dim strr As String
        PathLoad = APPPATH + "\Score"

        ' When there is no file, the function returns False and leaves the list as it was.
        If File.Exists(PathLoad) = False Then Return False

        Dim objReader As New StreamReader(PathLoad)
        lx.Items.Clear()
        Do While objReader.EndOfStream = False
            strr = objReader.ReadLine

            ' Each line needs at least three fields separated by |. Fewer fields throw, and any
            ' extra fields are ignored.
            Dim lix As New ListViewItem(strr.Split("|")(0))
            lix.SubItems.Add(strr.Split("|")(1))
            lix.SubItems.Add(strr.Split("|")(2))

            lx.Items.Add(lix)
        Loop
        Sort_Values(lx)
        objReader.Close()

        Return True


    End Function
    Sub Save_Score(ByRef lx As ListView)
        Sort_Values(lx)
        Dim APPPATH As String = GetAPP_Path()
        Dim PathSave As String = ""
        Dim strw1 As String
        PathSave = APPPATH + "\Score"
        ' The file is removed so the writer starts an empty one.
        If File.Exists(PathSave) = True Then File.Delete(PathSave)


        Dim objWriter As New System.IO.StreamWriter(PathSave)
        Dim i As Integer
        For i = 0 To lx.Items.Count - 1
            strw1 = lx.Items(i).SubItems(0).Text + "|" + lx.Items(i).SubItems(1).Text + "|" + lx.Items(i).SubItems(2).Text
            objWriter.WriteLine(strw1)
        Next

        objWriter.Close()

    End Sub
    Sub ADDCheckScore(ByVal score1 As Integer, ByVal level1 As Integer, ByVal lx As ListView)
        Dim canadd As Boolean = False
        Dim xx As ListViewItem
        For Each xx In lx.Items
            ' Scores are parsed with CInt, so non-numeric text throws. For example, with ten rows
            ' whose lowest score is 50, a score of 40 is rejected and 60 is added, giving eleven
            ' rows.
            If CInt(xx.Text) < score1 Then canadd = True
        Next
        If lx.Items.Count < 10 Then canadd = True
        If canadd = True Then
            xx = New ListViewItem(score1)
            xx.SubItems.Add(level1)
            xx.SubItems.Add(Date.Now.ToShortDateString)
            lx.Items.Add(xx)
        End If

    End Sub
    ''' <summary>
    ''' For each i, the row is swapped with any later row that has a higher score. After pass i,
    ''' position i holds the largest remaining score. For example, 5, 9, 7 becomes 9, 5, 7 and then
    ''' 9, 7, 5.
    ''' </summary>
    Sub Sort_Values(ByVal lx As ListView)
        Dim xtemp As ListViewItem

        For i = 0 To lx.Items.Count - 1
            For j = i + 1 To lx.Items.Count - 1
                If i <> j Then
                    If Int(lx.Items.Item(i).SubItems(0).Text) < Int(lx.Items.Item(j).SubItems(0).Text) Then
                        ' The clone keeps row j's old texts while its subitems are overwritten.
                        xtemp = lx.Items.Item(j).Clone()
                        lx.Items.Item(j).SubItems(0).Text = lx.Items.Item(i).SubItems(0).Text
                        lx.Items.Item(j).SubItems(1).Text = lx.Items.Item(i).SubItems(1).Text
                        lx.Items.Item(j).SubItems(2).Text = lx.Items.Item(i).SubItems(2).Text

                        lx.Items.Item(i).SubItems(0).Text = xtemp.SubItems(0).Text
                        lx.Items.Item(i).SubItems(1).Text = xtemp.SubItems(1).Text
                        lx.Items.Item(i).SubItems(2).Text = xtemp.SubItems(2).Text

                    End If
                End If

            Next
        Next
    End Sub

End Module
