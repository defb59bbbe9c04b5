' Mobipocket出力: mobigen.exeを通した保存と、mobigen.exeがないとき
Public Class MobiTests
    Private ReadOnly U8 As New UTF8Encoding(False)

    Private Function OpenText() As frmMain
        Dim f As frmMain = NewMain()
        g.Ini.bMobi = True
        ' The page break and 299 numbered lines make the text longer than one 4096-byte record, so
        ' the book needs at least two text records.
        Dim lines As New List(Of String) From {"吾輩は猫である", "夏目漱石", "", "　一。", "［＃改ページ］"}
        For i As Integer = 2 To 300
            lines.Add("　名前はまだ無い" & i & "。")
        Next
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(NewDir(), "neko.txt"), lines.ToArray), f.txtText))
        Return f
    End Function

    ''' <summary>d(pos)からのsizeバイトのビッグエンディアン</summary>
    Private Function BE(ByVal d() As Byte, ByVal pos As Integer, ByVal size As Integer) As Integer
        Dim v As Long = 0
        For i As Integer = 0 To size - 1
            ' The bytes are read most significant first into a Long. For example, bytes 01 00 with
            ' size 2 give 256.
            v = v * 256 + d(pos + i)
        Next
        Return CInt(v)
    End Function

    <Fact>
    Public Sub SaveWritesMobiWithTitleAndPagesInOrder()
        Dim f As frmMain = OpenText()
        Dim mobi As String = Path.Combine(NewDir(), "neko.mobi")
        f.SaveEPubAndMobi(mobi, "吾輩は猫である　上篇・第一章", "夏目漱石", f.ProgressBar1, Nothing, True)
        Dim d() As Byte = File.ReadAllBytes(mobi)
        ' The database name is the first 32 bytes of the file, padded with zeros, and is cut at a
        ' whole character: the first ten characters take 30 UTF-8 bytes, and ・ would make 33.
        Assert.Equal("吾輩は猫である　上篇", U8.GetString(d, 0, 32).TrimEnd(ChrW(0)))
        Assert.Equal("BOOKMOBI", Encoding.ASCII.GetString(d, 60, 8))
        ' Offset 76 holds the number of records. The record list starts at 78 with 8 bytes per
        ' record, the first 4 being the record offset.
        Dim n As Integer = BE(d, 76, 2)
        Dim r0 As Integer = BE(d, 78, 4)
        Assert.Equal("MOBI", Encoding.ASCII.GetString(d, r0 + 16, 4))
        ' Record 0 starts with the PalmDOC header (text length at +4, text record count at +8),
        ' followed by the MOBI header at +16, whose text encoding 65001 means UTF-8. The full
        ' title is stored at the offset and length given at +84 and +88, relative to record 0, and
        ' is not cut.
        Assert.Equal(65001, BE(d, r0 + 28, 4))
        Assert.Equal("吾輩は猫である　上篇・第一章", U8.GetString(d, r0 + BE(d, r0 + 84, 4), BE(d, r0 + 88, 4)))
        Dim count As Integer = BE(d, r0 + 8, 2)
        Assert.True(count >= 2)
        ' Records other than record 0 must all be text records.
        Assert.Equal(n - 1, count)
        Dim text As New MemoryStream
        For i As Integer = 1 To count
            Dim s As Integer = BE(d, 78 + 8 * i, 4)
            ' A text record ends where the next record starts, and the last one ends at the end of
            ' the file. Every record but the last must be exactly 4096 bytes.
            Dim e As Integer = If(i + 1 < n, BE(d, 78 + 8 * (i + 1), 4), d.Length)
            If i < count Then Assert.Equal(4096, e - s)
            text.Write(d, s, e - s)
        Next
        Assert.Equal(CLng(BE(d, r0 + 4, 4)), text.Length)
        Dim t As String = U8.GetString(text.ToArray)
        Dim pos As Integer = t.IndexOf("<p>　一。</p>")
        Assert.True(pos > 0)
        pos = t.IndexOf("<mbp:pagebreak/>", pos)
        For i As Integer = 2 To 300
            Dim p As Integer = t.IndexOf("<p>　名前はまだ無い" & i & "。</p>")
            Assert.True(p > pos, "名前はまだ無い" & i)
            pos = p
        Next
    End Sub

    <Fact>
    Public Sub WithoutMobigenNothingIsWritten()
        Dim f As frmMain = OpenText()
        Dim exe As String = Path.Combine(g.GetAppPath(), "mobigen.exe")
        Dim mobi As String = Path.Combine(NewDir(), "neko.mobi")
        Dim con As TextWriter = Console.Out
        Dim sw As New StringWriter
        ' mobigen.exe is moved aside and put back in Finally, so later tests still find it even if
        ' the save throws.
        File.Move(exe, exe & ".off")
        Try
            g.bBatch = True
            Console.SetOut(sw)
            f.SaveEPubAndMobi(mobi, "吾輩は猫である", "夏目漱石", f.ProgressBar1, Nothing, True)
        Finally
            Console.SetOut(con)
            g.bBatch = False
            File.Move(exe & ".off", exe)
        End Try
        Assert.Contains("mobigen.exeがないため、Mobipocketに変換できません。", sw.ToString)
        Assert.False(File.Exists(mobi))
        Assert.False(Directory.Exists(Path.Combine(g.GetAppPath(), "ePubTemp")))
    End Sub
End Class
