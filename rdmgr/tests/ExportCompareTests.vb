Imports System.Text

''' <summary>
''' TSV export and size compare (jobs 7 and 8).
''' </summary>
Public Class ExportCompareTests

    <Fact>
    Public Sub TsvHoldsEveryFileInShiftJisWithoutDriveLetters()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            ' The menu's file dialog can't be answered here: this is what it does after OK.
            Dim strFile As String = Path.Combine(NewDataFolder(), "out.txt")
            Dim writer As New StreamWriter(strFile, False, Encoding.GetEncoding("shift_jis"))
            ' SaveTSV gets the computer node, an open writer and an empty string; the writer is
            ' closed before reading so that every byte is flushed.
            CallPrivate(form, "SaveTSV", form.TreeView.Nodes(0), writer, "")
            writer.Close()

            ' Each line holds the volume, the path without its drive letter, the name and the size
            ' without separators; drives come in name order, and within DATA the folder files come
            ' first in file order, then the root files.
            Dim strExpected As String = String.Join(vbCrLf, New String() {
                "ARCHIVE" & vbTab & "\" & vbTab & "song.wav" & vbTab & "999",
                "BACKUP" & vbTab & "\" & vbTab & "song.mp3" & vbTab & "200",
                "DATA" & vbTab & "\music" & vbTab & "song.mp3" & vbTab & "200",
                "DATA" & vbTab & "\music" & vbTab & "other.mp3" & vbTab & "200",
                "DATA" & vbTab & "\docs" & vbTab & "メモ.txt" & vbTab & "1500",
                "DATA" & vbTab & "\docs" & vbTab & "copy.txt" & vbTab & "1500",
                "DATA" & vbTab & "\" & vbTab & "readme.txt" & vbTab & "50",
                "DATA" & vbTab & "\" & vbTab & "big.bin" & vbTab & "1000"}) & vbCrLf
            ' The bytes are compared as Shift JIS, so メモ.txt must be written in that encoding;
            ' line ends follow the platform.
            Assert.Equal(Encoding.GetEncoding("shift_jis").GetBytes(strExpected.Replace(vbCrLf, Environment.NewLine)), File.ReadAllBytes(strFile))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SizeCompareKeepsRepeatedSizesInColouredGroups()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            Dim strMessage As String = Nothing
            OnMessageBox(DialogResult.OK, Sub(s) strMessage = s)
            ' Before any search the list holds no search result, so the compare is refused.
            form.btnSizeCompare.PerformClick()
            Assert.Equal("サイズ比較は検索結果に対してのみ有効です。", strMessage)

            form.cbQueryWord.Text = "\.(mp3|txt|bin)$"
            form.btnQuery.PerformClick()
            ' Six DATA files match; BACKUP's song.mp3 is skipped because the drive is broken.
            Assert.Equal(6, form.ListView.Items.Count)
            form.btnSizeCompare.PerformClick()

            Dim sizes As String() = form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text).ToArray()
            ' Only sizes shared by two or more rows stay: 200 and 1,500 appear twice each, while
            ' 50 and 1,000 are dropped.
            Assert.Equal(New String() {"200", "200", "1,500", "1,500"}, sizes)
            ' The colour alternates per group: the 200 pair is green and the 1,500 pair sky blue.
            Assert.Equal(Drawing.Color.LightGreen, form.ListView.Items(0).BackColor)
            Assert.Equal(Drawing.Color.LightGreen, form.ListView.Items(1).BackColor)
            Assert.Equal(Drawing.Color.LightSkyBlue, form.ListView.Items(3).BackColor)
            Assert.Equal("2個のグループが重複しています", form.ToolStripStatusLabel1.Text)
        Finally
            form.Close()
        End Try
    End Sub

End Class
