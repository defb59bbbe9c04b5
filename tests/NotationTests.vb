' 青空文庫の注記: ここから…の字下げ、ルビの親文字、ルビの書き出し
Public Class NotationTests
    ''' <summary>表題と著者の後に本文を置いたテキストを、メインウィンドウで開く</summary>
    Private Function OpenText(ByVal mode As Integer, ByVal ParamArray body() As String) As frmMain
        Dim f As frmMain = NewMain()
        ' RubyMode is set before the file is opened, because the lines read by Rendered are
        ' already converted when SetInputFile returns.
        g.Ini.RubyMode = mode
        Dim lines As New List(Of String) From {"吾輩は猫である", "夏目漱石", ""}
        lines.AddRange(body)
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(NewDir(), "neko.txt"), lines.ToArray), f.txtText))
        Return f
    End Function

    ''' <summary>各行を「字下げ:本文」にして | でつなぐ</summary>
    Private Function Rendered(ByVal f As frmMain) As String
        Dim sb As New StringBuilder
        For Each l As CAozora.cALine In f.Aozora.Lines
            sb.Append(l.Indent & ":" & l.GetLine().TrimEnd() & "|")
        Next
        Return sb.ToString
    End Function

    Private Function Ruby(ByVal mode As Integer, ByVal base As String, ByVal reading As String) As String
        ' Mode 1 writes the reading in brackets after the base; any other mode writes HTML ruby.
        If mode = 1 Then Return base & "(" & reading & ")"
        Return "<ruby><rb>" & base & "</rb><rp>(</rp><rt>" & reading & "</rt><rp>)</rp></ruby>"
    End Function

    <Fact>
    Public Sub BlockIndentHoldsUntilItsEnd()
        Dim f As frmMain = OpenText(0, "［＃ここから２字下げ］", "一行目", "二行目", "［＃ここで字下げ終わり］", "後の行")
        ' The note lines themselves become empty lines; the opening note takes indent 2 and the
        ' closing note already takes 0. In the text box, the indent shows as a *字下げ*=2 line before
        ' 二行目.
        Assert.Contains("|2:|2:一行目|2:二行目|0:|0:後の行|", Rendered(f))
        Assert.Contains("*字下げ*=2" & Environment.NewLine & "二行目", f.txtText.Text)
    End Sub

    <Fact>
    Public Sub DotsStayPlainOutsideRubyMode0()
        Dim f As frmMain = OpenText(1, "猫が好き［＃「好き」に傍点］。")
        ' In ruby mode 1 the emphasis note is dropped and the text stays plain.
        Assert.Contains("|0:猫が好き。|", Rendered(f))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub AutoBaseStopsAtEarlierReading(ByVal mode As Integer)
        Dim f As frmMain = OpenText(mode, "東京《とうきょう》大学《だいがく》へ")
        ' Without ｜ the base of 大学 stops at the end of the earlier reading, so it is not read as
        ' 東京大学.
        Assert.Contains("|0:" & Ruby(mode, "東京", "とうきょう") & Ruby(mode, "大学", "だいがく") & "へ|", Rendered(f))
        Assert.Contains(Ruby(mode, "大学", "だいがく") & "へ", f.txtText.Text)
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub BaseIsWrittenOnceAndNextReadingKept(ByVal mode As Integer)
        Dim f As frmMain = OpenText(mode, "｜東京《とうきょう》｜大学《だいがく》", "　吾輩《わがはい》")
        Dim s As String = Rendered(f)
        ' Each base marked with ｜ is written once, and the reading on the next line is kept.
        Assert.Contains("|0:" & Ruby(mode, "東京", "とうきょう") & Ruby(mode, "大学", "だいがく") & "|", s)
        Assert.Contains("|0:　" & Ruby(mode, "吾輩", "わがはい") & "|", s)
    End Sub
End Class
