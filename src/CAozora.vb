''' <summary>
''' Holds one parsed document. Lines keeps one cALine per source line, in reading order. The fields
''' Indent, bBottomFit, bBottomUp and BottomSpace carry the block formatting that is currently in
''' force. Annotation children write to these fields, and each new line copies them at the start of
''' its CalcTag, so lines must be built in document order.
''' </summary>
Public Class CAozora
    ''' <summary>
    ''' One feed entry as Xml2List collects it. Because this is a Structure, adding it to an
    ''' ArrayList boxes a copy. Xml2List can therefore clear the fields of its working variable
    ''' straight after an Add without changing the stored item.
    ''' </summary>
    Public Structure sRssItem
        Public Title As String
        Public PubDate As String
        Public Description As String
        Public Link As String
    End Structure
    ''' <summary>
    ''' A node of the parse tree. A top-level node is one source line. A child node holds one
    ''' bracketed span (［…］, 《…》 or &lt;…&gt;), brackets included, or a lone "｜" marker. Annotation
    ''' children act backwards on the characters their parent holds just before Pos.
    ''' </summary>
    Public Class cALine
        Public Root As CAozora
        ''' <summary>
        ''' Handlers set this to False once they have applied an annotation. WriteLine prints any
        ''' child that is still enabled, so an annotation left enabled appears literally in the
        ''' output.
        ''' </summary>
        Public Enabled As Boolean = True
        ''' <summary>
        ''' When ChangeText is not empty, WriteLine prints it in place of the child's own
        ''' characters, at 50% size if bSmallText is set. SetKuntenOkurigana uses this for reading
        ''' marks and okurigana.
        ''' </summary>
        Public bSmallText As Boolean = False
        Public ChangeText As String = ""
        ''' <summary>
        ''' Set to the parent's AChars.Count when the child is attached. Range handlers therefore
        ''' treat parent indexes Pos-1, Pos-2 and so on as the text the annotation follows.
        ''' WriteLine emits the child right after parent index Pos-1.
        ''' </summary>
        Public Pos As Integer
        Public Parent As cALine
        Public Children As ArrayList = New ArrayList
        ''' <summary>
        ''' CalcTag first copies Indent, bBottomFit, bBottomUp and BottomSpace from Root. This
        ''' line's own SetNow, SetStart and SetEnd children may then overwrite them.
        ''' </summary>
        Public Indent As Integer = 0
        Public bPageBreak As Boolean = False
        Public bBottomFit As Boolean = False
        Public bBottomUp As Boolean = False
        Public BottomSpace As Integer = 0
        ''' <summary>
        ''' Picture holds a file name or a raw img tag string. Figure holds a bitmap already
        ''' downloaded by ReadXml or ReadHtml. CAozora.Dispose disposes that bitmap.
        ''' </summary>
        Public Picture As String = ""
        Public Figure As Bitmap = Nothing
        Public AChars As ArrayList = New ArrayList

        Public Sub New(ByRef Root As CAozora, ByRef Parent As cALine)
            Me.Root = Root
            Me.Parent = Parent
        End Sub

        ''' <summary>
        ''' Callers pass one character at a time, by iterating a String with For Each. Each call
        ''' therefore creates one cell.
        ''' </summary>
        Public Function AddChar(ByVal s As String) As cAChar
            Dim c As New cAChar(Me.Root, s)
            AChars.Add(c)
            Return c
        End Function

        ''' <summary>
        ''' The Ku flag makes cAChar.IsCharMode return None. In SetRubi's backward scan such a cell
        ''' joins any run instead of ending it.
        ''' </summary>
        Public Function AddKuNoJi(ByVal s As String) As cAChar
            Dim c As New cAChar(Me.Root, s)
            c.Ku = True
            AChars.Add(c)
            Return c
        End Function

        ''' <summary>
        ''' Pos is captured at call time. ReadTextBuilder attaches a child the moment it meets the
        ''' opening bracket, so Pos equals the number of characters read before the span.
        ''' </summary>
        Public Sub AddChild(ByRef Child As cALine)
            Child.Pos = AChars.Count
            Children.Add(Child)
        End Sub

        ''' <summary>
        ''' For a child node the result includes its brackets, because ReadTextBuilder stores the
        ''' opening bracket as the first cell and the closing one as the last. For example, "［＃傍点］"
        ''' comes back with both brackets.
        ''' </summary>
        Public Function Text() As String
            Dim ret As New System.Text.StringBuilder
            For Each a As cAChar In AChars
                ret.Append(a.s)
            Next
            Return ret.ToString
        End Function

        ''' <summary>
        ''' Interprets one node. The node first copies the block state from Root. Every child then
        ''' runs CalcTag, so nested spans are resolved and any child's page break marks this line.
        ''' Last, the node classifies its own text by its first character: ［ for annotations, &lt;
        ''' for inline HTML, 《 for readings.
        ''' </summary>
        Public Sub CalcTag(ByRef GaijiTable As CGaiji)
            Me.Indent = Me.Root.Indent
            Me.bBottomFit = Me.Root.bBottomFit
            Me.bBottomUp = Me.Root.bBottomUp
            Me.BottomSpace = Me.Root.BottomSpace
            For Each a As cALine In Me.Children
                a.CalcTag(GaijiTable)
                If a.bPageBreak Then Me.bPageBreak = True
            Next
            ' A node with no cells is either a top-level line made only of children or an empty
            ' line. It has no own text to interpret.
            If Me.AChars.Count = 0 Then Exit Sub
            Select Case AChars(0).s
                Case "［"
                    ' Example: "［＃傍点］" is 5 characters, so Substring(2, 2) gives "傍点". A bare
                    ' "［…］" without "＃" loses only its outer brackets in the next step.
                    Dim txt As String = Me.Text()

                    If txt.Length >= 3 Then
                        If txt.Substring(0, 2) = "［＃" Then txt = txt.Substring(2, txt.Length - 3)
                    End If
                    If txt.Length >= 2 Then If txt.Substring(0, 1) = "［" Then txt = txt.Substring(1, txt.Length - 2)
                    ' An empty annotation such as "［＃］" is dropped from the output entirely.
                    If txt.Length = 0 Then Me.Enabled = False : Exit Sub
                    ' An annotation right after a "※" describes that character. When the text
                    ' contains "「※」は", its first four characters are dropped. Text is cut at the
                    ' first "、", and SetGaiji replaces the ※ cell. Lookup errors are swallowed,
                    ' and the annotation is disabled whether or not the lookup succeeded.
                    If Me.Parent IsNot Nothing AndAlso Me.Pos > 0 Then
                        If Me.Parent.AChars(Me.Pos - 1).s = "※" Then
                            If txt.Contains("「※」は") Then txt = txt.Substring(4, txt.Length - 4)
                            If txt.Contains("、") Then txt = txt.Split("、")(0)
                            Try
                                CType(Me.Parent.AChars(Me.Pos - 1), cAChar).SetGaiji(txt, GaijiTable)
                            Catch ex As Exception
                            End Try
                            Me.Enabled = False
                            Exit Sub
                        End If
                    End If
                    ' GetValues splits the text into unquoted words and quoted parts. The handlers
                    ' below are tried in a fixed order, and the first one that returns True ends
                    ' the search. For example, SetTateNakoYoko takes the two-part "縦中横" form
                    ' before SetMushii, which drops the remaining one-part form.
                    Dim vals() As String = Me.GetValues(txt)
                    If SetDot(vals, GaijiTable) Then Exit Sub
                    If SetLineMode(vals) Then Exit Sub
                    If SetBold(vals) Then Exit Sub
                    If SetItalic(vals) Then Exit Sub
                    If SetTextSize(vals) Then Exit Sub
                    If SetTateNakoYoko(vals) Then Exit Sub
                    If SetAligen(vals) Then Exit Sub
                    If SetNow(vals) Then Exit Sub
                    If SetStart(vals) Then Exit Sub
                    If SetEnd(vals) Then Exit Sub
                    If SetKuntenOkurigana(vals) Then Exit Sub
                    If SetMushii(vals) Then Exit Sub
                    ' Both "ママ" forms give the quoted text, which ends just before this node, the
                    ' reading "ママ" through SetRubi. The annotation node itself is then disabled.
                    If vals.Length > 1 Then
                        If vals(0).Contains("ママ") Then SetRubi(Pos - vals(1).Length, Pos - 1, "ママ") : Enabled = False : Exit Sub
                    End If
                    If vals.Length > 2 AndAlso vals(0).Contains("注記") AndAlso vals(2).Contains("ママ") Then
                        SetRubi(Pos - vals(1).Length, Pos - 1, "ママ") : Enabled = False : Exit Sub
                    End If
                    ' Three textual forms mark an image: text starting "挿絵", text ending "入る", or
                    ' text containing ".png）" or ".jpg）". If GetFilename returns an empty name,
                    ' Exit Select skips the remaining checks. The node then stays enabled, is not
                    ' logged, and is printed literally.
                    If txt.Length > 3 Then
                        If Mid(txt, 1, 2) = "挿絵" Then
                            Dim s As String = GetFilename(txt)
                            If s = "" Then Exit Select
                            Picture = s : Exit Sub
                        ElseIf Mid(txt, txt.Length - 1, 2) = "入る" Then
                            Dim s As String = GetFilename(txt)
                            If s = "" Then Exit Select
                            Picture = s : Exit Sub
                        ElseIf txt.Contains(".png）") Or txt.Contains(".jpg）") Then
                            Dim s As String = GetFilename(txt)
                            If s = "" Then Exit Select
                            Picture = s : Exit Sub
                        End If
                    End If
                    ' Notes about the source edition ("底本") are dropped without output.
                    If vals(0).Contains("底本") Then Me.Enabled = False : Exit Sub
                    ' This handles the form "「X」は<name>", where X is a single character. The name,
                    ' cut at the first "、", is looked up as a gaiji name for the character before
                    ' the annotation. Only the exact name "ローマ数字" gets the quoted character
                    ' appended before lookup. A failed lookup falls through to the log below.
                    If vals.Length = 2 Then
                        If vals(0).Length > 1 AndAlso vals(0).Substring(0, 1) = "は" AndAlso vals(1).Length = 1 Then
                            Dim s As String = vals(0).Substring(1)
                            If s.Contains("、") Then s = s.Split("、")(0)
                            If s = "ローマ数字" Then s &= vals(1)
                            Try
                                If CType(Me.Parent.AChars(Me.Pos - 1), cAChar).SetGaiji(s, GaijiTable) Then
                                    Me.Enabled = False : Exit Sub
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    ' Nothing recognised the annotation. It is logged and left enabled, so
                    ' WriteLine prints it in full-width parentheses where it stood.
                    If Root.log IsNot Nothing Then Root.log.WriteLine(vbTab & "未実装=" & txt)
                    Console.WriteLine("　未実装=" & txt)
                    Me.Enabled = True
                    Exit Sub
                ' This is an inline HTML tag kept by ReadTextBuilder. Only an img tag with src=
                ' becomes a Picture. Any other tag stays enabled and is printed literally.
                Case "<"
                    Dim txt As String = Me.Text()
                    If txt.Length > 2 Then txt = txt.Substring(1, txt.Length - 2)
                    If LCase(Mid(txt, 1, 3)) = "img" Then
                        Dim s As String = GetFilenameHtml(txt)
                        If s <> "" Then Picture = s : Exit Sub
                    End If
                    Exit Sub
                ' A 《…》 span is a reading (ruby) for the characters before it.
                Case "《"
                    Me.SetRubi()
            End Select
        End Sub

        ''' <summary>
        ''' InStr is 1-based, so Mid(txt, i) keeps text from "src=" onward. If there is no quote
        ''' anywhere after that, the value runs from the "=" to the next space. Otherwise it is the
        ''' text between the first two quotes.
        ''' </summary>
        Private Function GetFilenameHtml(ByVal txt As String) As String
            Dim i As Object = InStr(LCase(txt), "src=")
            If i = 0 Then Return ""
            txt = Mid(txt, i)
            Dim bAct As Boolean = False
            Dim strRet As String = ""
            If InStr(txt, """") = 0 Then
                For Each c As String In txt
                    If c = "=" Then
                        bAct = True
                    ElseIf bAct Then
                        If c = " " Then Exit For
                        strRet &= c
                    End If
                Next
            Else
                For Each c As String In txt
                    If c = """" Then
                        bAct = True
                    ElseIf bAct Then
                        If c = """" Then Exit For
                        strRet &= c
                    End If
                Next
            End If
            ' Stray quotes are trimmed, and "/" becomes "\" so the name can be split into
            ' directory and file parts. For example, src="img/a.png" gives img\a.png.
            If Mid(strRet, 1, 1) = """" Then strRet = Mid(strRet, 2)
            If Mid(strRet, strRet.Length, 1) = """" Then strRet = Mid(strRet, 1, strRet.Length - 1)
            strRet = strRet.Replace("/", "\")
            Return strRet
        End Function

        ''' <summary>
        ''' With no parentheses at all, the name is the second space-separated word, or the whole
        ''' text if there is no space. Otherwise the text inside the first full-width pair is used,
        ''' or inside the first ASCII pair when no full-width "（" exists, up to the first 、. For
        ''' example, "挿絵（fig01.png、横321×縦123）入る" gives fig01.png.
        ''' </summary>
        Private Function GetFilename(ByVal txt As String) As String
            If InStr(txt, "（") = 0 And InStr(txt, "(") = 0 Then
                If InStr(txt, " ") <> 0 Then
                    Return txt.Split(" ")(1)
                Else
                    Return txt
                End If
            End If
            Dim bAct As Boolean = False
            Dim strRet As String = ""
            If InStr(txt, "（") > 0 Then
                For Each c As String In txt
                    If c = "（" Then
                        bAct = True
                    ElseIf bAct Then
                        If c = "）" Then Exit For
                        strRet &= c
                    End If
                Next
            Else
                For Each c As String In txt
                    If c = "(" Then
                        bAct = True
                    ElseIf bAct Then
                        If c = ")" Then Exit For
                        strRet &= c
                    End If
                Next
            End If
            strRet = strRet.Split("、"c)(0)
            ' Empty parentheses fall back to the whole annotation text.
            If strRet.Length = 0 Then Return txt
            If Mid(strRet, 1, 1) = """" Then strRet = Mid(strRet, 2)
            If Mid(strRet, strRet.Length, 1) = """" Then strRet = Mid(strRet, 1, strRet.Length - 1)
            strRet = strRet.Replace("/", "\")
            Return strRet
        End Function

        ''' <summary>
        ''' Finds where the reading's base text starts. An explicit "｜" marker sibling wins.
        ''' Otherwise the base is the run of same-class characters ending just before this node and
        ''' starting no earlier than the previous reading. In both cases the base ends at the parent cell Pos-1.
        ''' </summary>
        Public Sub SetRubi()
            Dim iStart As Integer = Pos - 1
            If iStart < 0 Then Exit Sub
            Dim barLine As cALine = Nothing
            Dim iMin As Integer = 0
            ' Siblings are scanned in Pos order, and the scan stops at this node. An earlier 《…》
            ' sibling clears any bar seen before it, so each "｜" serves only the next reading, and
            ' it sets iMin, so the automatic base cannot reach back over that reading either. For
            ' example, in "｜東京《とうきょう》", the bar has Pos 0 and the reading has Pos 2.
            For Each a As cALine In Me.Parent.Children
                If a.Pos > Me.Pos Then Exit For
                If a.AChars.Count > 0 Then
                    If a.AChars(0).s = "｜" Then
                        barLine = a
                    ElseIf a.AChars(0).s = "《" Then
                        If a.Pos = Me.Pos Then
                            Exit For
                        Else
                            barLine = Nothing
                            iMin = a.Pos
                        End If
                    End If
                End If
            Next
            Dim i As Integer = iStart
            ' Automatic base. In "私は漢字《かんじ》", iStart is 3 (字, Kanji). The previous cell 漢 is also
            ' Kanji, so i becomes 2. は is Kana, so the scan stops. The base is 漢字. None-class
            ' cells such as "ー" never stop the scan. The scan ends at iMin at the latest.
            If barLine Is Nothing Then
                Dim m As cAChar.eCharMode = CType(Me.Parent.AChars(i), cAChar).IsCharMode()
                Do While i > iMin
                    Dim m2 As cAChar.eCharMode = CType(Me.Parent.AChars(i - 1), cAChar).IsCharMode()
                    If m2 = cAChar.eCharMode.None Or m = m2 Then
                        'OK
                    Else
                        Exit Do
                    End If
                    i -= 1
                Loop
            Else
                ' The base starts at the bar's Pos, which is the first character after "｜". The
                ' bar node is disabled so it is not printed.
                i = barLine.Pos
                barLine.Enabled = False
            End If
            ' The node's own text still has its 《》 brackets. The overload strips them.
            SetRubi(i, iStart, Me.Text)
        End Sub

        ''' <summary>
        ''' Stores the reading and the base length on the first base cell only. WriteLine later
        ''' consumes BaseCount cells from there. For example, iStart 2 and iEnd 3 give BaseCount 2.
        ''' An out-of-range index is swallowed, and the node is disabled either way.
        ''' </summary>
        Public Sub SetRubi(ByVal iStart As Integer, ByVal iEnd As Integer, ByVal Rubi As String)
            If iStart < 0 Or iEnd < 0 Then Exit Sub
            ' Only a reading that begins with "《" is trimmed, by one character at each end. For
            ' example, "《かんじ》" becomes "かんじ".
            If Rubi.Length > 1 AndAlso Rubi.Substring(0, 1) = "《" Then Rubi = Rubi.Substring(1, Rubi.Length - 2)
            Try
                With CType(Me.Parent.AChars(iStart), cAChar)
                    .Rubi = Rubi
                    .BaseCount = iEnd - iStart + 1
                End With
            Catch ex As Exception
            End Try
            Me.Enabled = False
        End Sub

        ''' <summary>
        ''' One-shot commands that affect only the line holding the annotation. They write to
        ''' Parent, overwriting the values Parent copied from Root a moment earlier, and leave Root
        ''' alone. A page break is set on this node, and the parent's CalcTag loop carries it up.
        ''' Block forms ("ここから…") are left to SetStart.
        ''' </summary>
        Public Function SetNow(ByRef vals() As String) As Boolean
            If vals(0).Contains("ここから") Then Return False
            If vals(0).Contains("改ページ") Or vals(0).Contains("改頁") Or vals(0).Contains("改丁") Or vals(0).Contains("改段") Then
                Me.bPageBreak = True
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("地付き") Or vals(0).Contains("右寄せ") Or vals(0).Contains("地寄せ") Or vals(0).Contains("行末寄せ") Then
                Me.Parent.bBottomFit = True
                Me.Parent.BottomSpace = 0
                Me.Enabled = False
                Return True
            End If
            ' Example: "天から３字下げ" becomes "３字下げ", then "３", so Indent is 3. Returning False for an
            ' unreadable number lets later handlers, and finally the unimplemented log, see the
            ' annotation.
            If vals(0).Contains("天から") Or vals(0).Contains("天より") Then
                Dim s As String = vals(0).Replace("天から", "").Replace("天より", "")
                If s.Contains("字下げ") Then
                    s = s.Replace("字下げ", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    If iNum = -1 Then Return False
                    Me.Parent.Indent = iNum
                    Me.Enabled = False
                    Return True
                End If
            ElseIf vals(0).Contains("地から") Or vals(0).Contains("地より") Then
                Dim s As String = vals(0).Replace("地から", "").Replace("地より", "")
                If s.Contains("字上げ") Or s.Contains("地上げ") Or s.Contains("字上がり") Then
                    s = s.Replace("字上げ", "").Replace("地上げ", "").Replace("字上がり", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    If iNum = -1 Then Return False
                    Me.Parent.BottomSpace = iNum
                    Me.Parent.bBottomFit = True
                    Me.Enabled = False
                    Return True
                ElseIf s.Contains("下げ") And s.Contains("字あき") Then
                    s = s.Replace("下げ", "").Replace("字あき", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    If iNum = -1 Then Return False
                    Me.Parent.BottomSpace = iNum
                    Me.Parent.bBottomFit = True
                    Me.Enabled = False
                    Return True
                End If
            ElseIf vals(0).Contains("字下げ") Then
                Dim s As String = vals(0).Replace("字下げ", "")
                Dim iNum As Integer = cALine.GetNum(s)
                If iNum = -1 Then Return False
                Me.Parent.Indent = iNum
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Block start ("ここから…"). Root is written, so every later line picks up the value in its
        ''' own CalcTag until SetEnd clears it. Parent is set too, because it copied Root before
        ''' this child ran. For example, "ここから２字下げ" gives Root.Indent 2.
        ''' </summary>
        Public Function SetStart(ByRef vals() As String) As Boolean
            If Not vals(0).Contains("ここから") Then Return False
            Dim s As String = vals(0).Replace("ここから", "").Replace("天より", "").Replace("本文より", "").Replace("地より", "")
            If s.Contains("字下げ") Then
                ' The indent is the number before "、"; "２字下げ、折り返して３字下げ" gives 2.
                Dim iNumLine As Integer = cALine.GetNum(s.Split("、"c)(0).Replace("字下げ", ""))
                If iNumLine = -1 Then iNumLine = cALine.GetNum(s.Replace("字下げ", ""))
                If iNumLine = -1 Then Return False
                Me.Root.Indent = iNumLine
                Me.Parent.Indent = Me.Root.Indent
                Me.Enabled = False
                Return True
            ElseIf s.Contains("字上げ") Or s.Contains("地上げ") Or s.Contains("字上がり") Then
                Dim iNumLine As Integer = cALine.GetNum(s.Replace("字上げ", "").Replace("地上げ", "").Replace("字上がり", ""))
                If iNumLine = -1 Then Return False
                Me.Root.BottomSpace = iNumLine
                Me.Root.bBottomUp = True
                Me.Parent.bBottomUp = Me.Root.bBottomUp
                Me.Parent.BottomSpace = Me.Root.BottomSpace
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Block end. Any of "ここで", "終わり" or "ここまで" qualifies. "字下げ" resets the indent to 0 on Root
        ''' and on this line. The raised-from-bottom forms clear bBottomUp.
        ''' </summary>
        Public Function SetEnd(ByRef vals() As String) As Boolean
            If Not vals(0).Contains("ここで") And Not vals(0).Contains("終わり") And Not vals(0).Contains("ここまで") Then Return False
            Dim s As String = vals(0).Replace("ここで", "").Replace("終わり", "").Replace("ここまで", "").Replace("、", "")
            If s.Contains("字下げ") Then
                Me.Root.Indent = 0
                Me.Parent.Indent = 0
                Me.Enabled = False
                Return True
            ElseIf s.Contains("字上げ") Or s.Contains("地上げ") Or s.Contains("字上がり") Then
                Me.Root.bBottomUp = False
                Me.Parent.bBottomUp = False
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A one-part annotation that is a listed kanbun mark stays enabled and is printed in place
        ''' as small text. Otherwise, text of 3 to 9 characters wrapped in full-width parentheses is
        ''' printed without them, so "（ニ）" becomes "ニ" at 50%. A two-part "小文字" sets size -2 on the
        ''' quoted text.
        ''' </summary>
        Public Function SetKuntenOkurigana(ByRef vals() As String) As Boolean
            If vals.Length = 1 Then
                Select Case vals(0)
                    Case "一", "二", "三", "四", "レ", "一レ", "二レ", "乙", "甲", "丙", "丁", "下", "中", "上", "上レ"
                        'OK
                    Case Else
                        If vals(0).Length < 3 Or vals(0).Length > 9 Then Return False
                        If vals(0).Substring(0, 1) <> "（" Then Return False
                        If vals(0).Substring(vals(0).Length - 1, 1) <> "）" Then Return False
                        Me.ChangeText = vals(0).Replace("（", "").Replace("）", "")
                        Me.bSmallText = True
                        Return True
                End Select
                Me.ChangeText = vals(0)
                Me.bSmallText = True
                Me.Enabled = True
                Return True
            ElseIf vals.Length = 2 Then
                If vals(0).Contains("小文字") Then
                    Me.Parent.SetKomoji(Me.Pos, vals(1).Length, -2)
                    Me.Enabled = False
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Unlike SetTextSize, this assigns Size rather than adding to it. The loop covers indexes
        ''' iPos-1 down to iPos-iLen and skips any outside AChars. For example, iPos 5 and iLen 2
        ''' touch cells 4 and 3.
        ''' </summary>
        Public Sub SetKomoji(ByVal iPos As Integer, ByVal iLen As Integer, ByVal size As Integer)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).size = size
            Next
        End Sub

        ''' <summary>
        ''' Annotations that are recognised but not rendered. They are disabled so they leave no
        ''' trace in the output.
        ''' </summary>
        Public Function SetMushii(ByRef vals() As String) As Boolean
            If vals(0).Contains("割り注") Or vals(0).Contains("割注") Or vals(0).Contains("割書") Or vals(0).Contains("引用文") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("横組") Or vals(0).Contains("横書") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("段組") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("にルビ") Or vals(0).Contains("ルビは") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("は横一列") Or vals(0).Contains("は横１列") Or vals(0).Contains("は横一文字") Or vals(0).Contains("は横１文字") Or
                vals(0).Contains("は一文字") Or vals(0).Contains("は１文字") Or
                vals(0).Contains("は一字") Or vals(0).Contains("は１字") Or
                vals(0).Contains("横並び") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("注釈番号") Then
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("縦中横") Then
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Emphasis marks on quoted text, for example "「猫」に傍点". Marks default to "・". Named
        ''' variants prefer the GaijiTable entry and use a literal mark when the entry is missing. A
        ''' "傍記" annotation with a third quoted part uses that part as the mark.
        ''' </summary>
        Public Function SetDot(ByRef vals() As String, ByRef GaijiTable As CGaiji) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If Not (vals(0).Contains("傍点") Or vals(0).Contains("傍記")) Then Return False

            Dim s As String = "・"
            ' With three parts, such as "「A」に「B」の傍記", GetValues gives vals(2) = B, which becomes
            ' the mark.
            If vals(0).Contains("傍記") AndAlso vals.Length = 3 Then
                s = vals(2)
            ElseIf vals(0).Contains("白丸傍点") Then
                If GaijiTable.Table.ContainsKey("白ビュレット") Then
                    s = GaijiTable.Table.Item("白ビュレット")
                Else
                    s = "◦"
                End If
            ElseIf vals(0).Contains("二重丸傍点") Then
                s = "◎"
            ElseIf vals(0).Contains("蛇の目丸傍点") Then
                If GaijiTable.Table.ContainsKey("蛇の目") Then
                    s = GaijiTable.Table.Item("蛇の目")
                Else
                    s = "◉"
                End If
            ElseIf vals(0).Contains("黒三角傍点") Then
                s = "▲"
            ElseIf vals(0).Contains("白三角傍点") Then
                s = "△"
            ElseIf vals(0).Contains("白ゴマ傍点") Then
                If GaijiTable.Table.ContainsKey("白ゴマ") Then
                    s = GaijiTable.Table.Item("白ゴマ")
                Else
                    s = "ヽ"
                End If
            End If
            Me.Parent.SetDot(Me.Pos, vals(1).Length, s)
            Me.Enabled = False
            Return True
        End Function

        ''' <summary>
        ''' Same backward range as SetKomoji: cells iPos-1 down to iPos-iLen.
        ''' </summary>
        Public Sub SetDot(ByVal iPos As Integer, ByVal iLen As Integer, ByVal dot As String)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).dot = dot
            Next
        End Sub

        ''' <summary>
        ''' "二重傍線" and "波傍線" both contain "傍線", so the generic "傍線" test must stay last. WriteLine
        ''' draws every mode other than None as a plain underline.
        ''' </summary>
        Public Function SetLineMode(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If vals(0).Contains("二重傍線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.DoubleLine)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("点線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Dot)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("破線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Dash)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("一点鎖線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.DashDot)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("二点鎖線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.DashDotDot)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("波傍線") OrElse vals(0).Contains("波線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Wave)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("取消線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Cancel)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("アンダーライン") OrElse vals(0).Contains("左傍線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Under)
                Me.Enabled = False
                Return True
            End If
            If vals(0).Contains("傍線") Then
                Me.Parent.SetLineMode(Me.Pos, vals(1).Length, cAChar.eLineMode.Line)
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function

        Public Sub SetLineMode(ByVal iPos As Integer, ByVal iLen As Integer, ByVal LineMode As cAChar.eLineMode)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).LineMode = LineMode
            Next
        End Sub

        ''' <summary>
        ''' Sets Bold over the quoted length. "ゴシック" and "ゴチック" are treated the same as "太字".
        ''' </summary>
        Public Function SetBold(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If Not vals(0).Contains("太字") And Not vals(0).Contains("ゴシック") And Not vals(0).Contains("ゴチック") Then Return False
            Me.Parent.SetBold(Me.Pos, vals(1).Length)
            Me.Enabled = False
            Return True
        End Function

        Public Sub SetBold(ByVal iPos As Integer, ByVal iLen As Integer)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).Bold = True
            Next
        End Sub

        ''' <summary>
        ''' Italic over the quoted length. "斜体" and "イタリック" are equivalent.
        ''' </summary>
        Public Function SetItalic(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If Not vals(0).Contains("斜体") And Not vals(0).Contains("イタリック") Then Return False
            Me.Parent.SetItalic(Me.Pos, vals(1).Length)
            Me.Enabled = False
            Return True
        End Function

        Public Sub SetItalic(ByVal iPos As Integer, ByVal iLen As Integer)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).Italic = True
            Next
        End Sub

        ''' <summary>
        ''' Flags the quoted characters as upright-in-vertical. Only the two-part form reaches here.
        ''' SetMushii drops the one-part form.
        ''' </summary>
        Public Function SetTateNakoYoko(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If vals(0).Contains("縦中横") Then
                Me.Parent.SetTateNakoYoko(Me.Pos, vals(1).Length)
                Me.Enabled = False
                Return True
            End If
            Return False
        End Function

        Public Sub SetTateNakoYoko(ByVal iPos As Integer, ByVal iLen As Integer)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).bTateNakaYoko = True
            Next
        End Sub

        ''' <summary>
        ''' "小書き" adds -2 to Size. "上付き", "下付き" and "天地左右中央" all store 0 in Aligen, so they are
        ''' consumed without producing different values.
        ''' </summary>
        Public Function SetAligen(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then Return Nothing
            If vals(0).Contains("小書き") Then
                Me.Parent.SetTextSize(Me.Pos, vals(1).Length, -2)
                Me.Enabled = False
                Return True
            ElseIf vals(0).Contains("上付き") Then
                Me.Parent.SetAligen(Me.Pos, vals(1).Length, 0)
                Me.Enabled = False
                Return True
            ElseIf vals(0).Contains("下付き") Then
                Me.Parent.SetAligen(Me.Pos, vals(1).Length, 0)
                Me.Enabled = False
                Return True
            ElseIf vals(0).Contains("天地左右中央") Then
                Me.Parent.SetAligen(Me.Pos, vals(1).Length, 0)
                Me.Enabled = False
                Return True
            End If
        End Function

        Public Sub SetAligen(ByVal iPos As Integer, ByVal iLen As Integer, ByVal AligenMode As String)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).Aligen = AligenMode
            Next
        End Sub

        ''' <summary>
        ''' One-part forms resize the run that ends just before the annotation, back to the line
        ''' start or the nearest space (SetTextSize2Top). Two-part forms resize the quoted length.
        ''' Size 4 renders as 180% and size -2 as 60%.
        ''' </summary>
        Public Function SetTextSize(ByRef vals() As String) As Boolean
            If vals Is Nothing Then Return Nothing
            If vals.Length < 2 Then
                If vals(0) = "大文字" Or vals(0) = "大文字、太字" Then
                    Me.Parent.SetTextSize2Top(Me.Pos, 4)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0) = "大見出し" Then
                    Me.Parent.SetTextSize2Top(Me.Pos, 4)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0) = "中文字" Then
                    Me.Parent.SetTextSize2Top(Me.Pos, 2)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0) = "小文字" Then
                    Me.Parent.SetTextSize2Top(Me.Pos, -2)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0).Contains("段階大きな文字") Or vals(0).Contains("段階大きな活字") Or vals(0).Contains("回り大きな文字") Then
                    Dim s As String = vals(0).Replace("段階大きな文字", "").Replace("段階大きな活字", "").Replace("回り大きな文字", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    If iNum = -1 Then Return False
                    Me.Parent.SetTextSize2Top(Me.Pos, iNum)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0).Contains("段階小さな文字") Or vals(0).Contains("段階小さな活字") Or vals(0).Contains("回り小さな文字") Then
                    Dim s As String = vals(0).Replace("段階小さな文字", "").Replace("段階小さな活字", "").Replace("回り小さな文字", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    If iNum = -1 Then Return False
                    Me.Parent.SetTextSize2Top(Me.Pos, -iNum)
                    Me.Enabled = False
                    Return True
                End If
            Else
                ' Example: vals(0) = "は２段階大きな文字" becomes "２" once the phrases and "は" are removed,
                ' so the quoted text gets +2.
                If vals(0).Contains("段階大きな文字") Or vals(0).Contains("回り大きな文字") Then
                    Dim s As String = vals(0).Replace("は本文より", "").Replace("段階大きな文字", "").Replace("回り大きな文字", "").Replace("は", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    Me.Parent.SetTextSize(Me.Pos, vals(1).Length, iNum)
                    Me.Enabled = False
                    Return True
                ElseIf vals(0).Contains("段階小さな文字") Or vals(0).Contains("回り小さな文字") Then
                    Dim s As String = vals(0).Replace("は本文より", "").Replace("段階小さな文字", "").Replace("回り小さな文字", "").Replace("は", "")
                    Dim iNum As Integer = cALine.GetNum(s)
                    Me.Parent.SetTextSize(Me.Pos, vals(1).Length, -iNum)
                    Me.Enabled = False
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Converts a written number with GetNum, then applies the integer overload.
        ''' </summary>
        Public Sub SetTextSize(ByVal iPos As Integer, ByVal iLen As Integer, ByVal txt As String)
            SetTextSize(iPos, iLen, cALine.GetNum(txt))
        End Sub

        ''' <summary>
        ''' The size is added, so nested size annotations accumulate. For example, two +2
        ''' annotations give Size 4, which renders at 180%.
        ''' </summary>
        Public Sub SetTextSize(ByVal iPos As Integer, ByVal iLen As Integer, ByVal sz As Integer)
            For i As Integer = iPos - 1 To iPos - iLen Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                Me.AChars(i).Size += sz
            Next
        End Sub

        Public Sub SetTextSize2Top(ByVal iPos As Integer, ByVal sz As Integer)
            For i As Integer = iPos - 1 To 0 Step -1
                If i >= Me.AChars.Count Then Continue For
                If i < 0 Then Continue For
                If Me.AChars(i).s = " " Or Me.AChars(i).s = "　" Then Exit For
                Me.AChars(i).Size += sz
            Next
        End Sub

        ''' <summary>
        ''' Collects only full-width digits and the kanji one to nine, plus full-width zero,
        ''' ignoring all other characters. The result is clamped to the range 0–9. Examples: "３"
        ''' gives 3, "１２" gives 12 which is clamped to 9, and text with no digit, such as "十", gives
        ''' -1.
        ''' </summary>
        Public Shared Function GetNum(ByVal txt As String) As Integer
            If txt Is Nothing OrElse txt.Length = 0 Then Return -1
            Dim num As String = ""
            For i As Integer = 0 To txt.Length - 1
                Select Case txt.Substring(i, 1)
                    Case "１", "一"
                        num &= "1"
                    Case "２", "二"
                        num &= "2"
                    Case "３", "三"
                        num &= "3"
                    Case "４", "四"
                        num &= "4"
                    Case "５", "五"
                        num &= "5"
                    Case "６", "六"
                        num &= "6"
                    Case "７", "七"
                        num &= "7"
                    Case "８", "八"
                        num &= "8"
                    Case "９", "九"
                        num &= "9"
                    Case "０"
                        num &= "0"
                End Select
            Next
            If IsNumeric(num) Then
                Dim i As Integer = CInt(num)
                If i < 0 Then i = 0
                If i > 9 Then i = 9
                Return i
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' vals(0) collects all unquoted text. Each 「 opens a new slot, and text after a closing 」
        ''' returns to vals(0). Example: "「猫」に傍点" gives {"に傍点", "猫"}. The bracket characters
        ''' themselves are dropped.
        ''' </summary>
        Public Function GetValues(ByRef txt As String) As String()
            Dim vals As String() = {""}
            Dim q As Integer = 0
            Dim b As Boolean = False
            For Each c As String In txt
                Select Case c
                    Case "「"
                        b = True
                        q += 1
                        ReDim Preserve vals(q)
                        vals(q) = ""
                    Case "」"
                        b = False
                    Case Else
                        If b Then
                            vals(q) = vals(q) & c
                        Else
                            vals(0) = vals(0) & c
                        End If
                End Select
            Next
            Return vals
        End Function

        ''' <summary>
        ''' Same split as above, but it reads this node's cells, so the outer brackets of the
        ''' annotation stay in vals(0).
        ''' </summary>
        Public Function GetValues() As String()
            Dim vals As String() = {""}
            Dim q As Integer = 0
            Dim b As Boolean = False
            For Each a As cAChar In Me.AChars
                Select Case a.s
                    Case "「"
                        b = True
                        q += 1
                        ReDim Preserve vals(q)
                        vals(q) = ""
                    Case "」"
                        b = False
                    Case Else
                        If b Then
                            vals(q) = vals(q) & a.s
                        Else
                            vals(0) = vals(0) & a.s
                        End If
                End Select
            Next
            Return vals
        End Function

        ''' <summary>
        ''' Returns one rendered line with its trailing newline.
        ''' </summary>
        Public Function GetLine() As String
            Dim ret As New System.Text.StringBuilder
            WriteLine(ret)
            Return ret.ToString()
        End Function
        ''' <summary>
        ''' Renders the cells as text with inline span, ruby and rp markup. Spans open in the order
        ''' size, bold, italic, line, and close when a cell lacks the attribute. Enabled children
        ''' are emitted after the cell they follow.
        ''' </summary>
        Public Sub WriteLine(ByRef ret As System.Text.StringBuilder, Optional ByVal bCrlf As Boolean = True)
            ' A line made only of children, such as a line holding nothing but annotations,
            ' produces no output, not even a newline.
            If Me.AChars.Count = 0 And Me.Children.Count > 0 Then Exit Sub
            Dim bBold As Boolean = False
            Dim bItalic As Boolean = False
            Dim bLine As Boolean = False
            Dim textSizeTag As Integer = 0
            Dim c As cAChar
            For i As Integer = 0 To AChars.Count - 1
                c = CType(AChars(i), cAChar)
                ' A size span opens only at the first sized cell of a run, with width 100 + 20 ×
                ' Size percent. For example, Size 2 gives 140% and Size -2 gives 60%. It closes at
                ' the next cell whose Size is 0.
                If Not c.Size = 0 And textSizeTag = 0 Then
                    If c.Size > 0 Then
                        ret.Append("<span style=""font-size: " & CStr(20 * c.Size + 100) & "%"">")
                    Else
                        ret.Append("<span style=""font-size: " & CStr(100 + 20 * c.Size) & "%"">")
                    End If
                    textSizeTag = c.Size
                End If
                If c.Bold And Not bBold Then
                    ret.Append("<span style=""font-weight: bold;"">")
                    bBold = True
                End If
                If c.Italic And Not bItalic Then
                    ret.Append("<span style=""font-style: italic;"">")
                    bItalic = True
                End If
                ' Every line mode is written as the same underline span.
                If Not c.LineMode = cAChar.eLineMode.None And Not bLine Then
                    ret.Append("<span style=""text-decoration: underline;"">")
                    bLine = True
                End If
                If c.LineMode = cAChar.eLineMode.None And bLine Then
                    ret.Append("</span>")
                    bLine = False
                End If
                If Not c.Italic And bItalic Then
                    ret.Append("</span>")
                    bItalic = False
                End If
                If Not c.Bold And bBold Then
                    ret.Append("</span>")
                    bBold = False
                End If
                If c.Size = 0 And Not textSizeTag = 0 Then
                    ret.Append("</span>")
                    textSizeTag = 0
                End If
                ' For a reading, the loop advances i through the base cells and then steps back to
                ' the last base cell, so the next cell is written by the next pass as its own cell.
                ' In RubyMode 0 a dotted cell outside a base is written as a one-cell reading of its dot.
                If c.BaseCount > 0 Or (c.dot <> "" And Me.Root.RubyMode = 0) Then
                    Dim rubi As String = c.Rubi
                    Dim iBase As Integer = c.BaseCount
                    If iBase = 0 Then rubi = c.dot : iBase = 1
                    ' RubyMode 0 writes ruby markup. The rp parentheses are shown by readers
                    ' without ruby support, half-width when bRubyHan is set and full-width
                    ' otherwise.
                    If Me.Root.RubyMode = 0 Then
                        ret.Append("<ruby>")
                        ret.Append("<rb>")
                        For k As Integer = 1 To iBase
                            ret.Append(c.s)
                            i += 1
                            If i < AChars.Count Then c = CType(AChars(i), cAChar)
                        Next
                        ret.Append("</rb>")
                        ret.Append("<rp>")
                        If Me.Root.bRubyHan Then
                            ret.Append("(")
                        Else
                            ret.Append("（")
                        End If
                        ret.Append("</rp>")
                        ret.Append("<rt>")
                        ret.Append(rubi)
                        ret.Append("</rt>")
                        ret.Append("<rp>")
                        If Me.Root.bRubyHan Then
                            ret.Append(")")
                        Else
                            ret.Append("）")
                        End If
                        ret.Append("</rp>")
                        ret.Append("</ruby>")
                    ElseIf Me.Root.RubyMode >= 1 Then
                        Dim strBase As String = ""
                        For k As Integer = 1 To iBase
                            strBase &= c.s
                            If c.Gaiji <> "" Then
                                If Me.Root.bRubyHan Then
                                    strBase &= "(" & c.Gaiji & ")"
                                Else
                                    strBase &= "（" & c.Gaiji & "）"
                                End If
                            End If
                            i += 1
                            If i < AChars.Count Then c = CType(AChars(i), cAChar)
                        Next
                        ret.Append(strBase)
                        If Me.Root.RubyMode = 1 Then
                            If Me.Root.bRubyHan Then
                                ret.Append("(")
                            Else
                                ret.Append("（")
                            End If
                            ret.Append(rubi)
                            If Me.Root.bRubyHan Then
                                ret.Append(")")
                            Else
                                ret.Append("）")
                            End If
                        End If
                    End If
                    i -= 1
                Else
                    ' Appends the current cell.
                    ret.Append(c.s)

                    ' An unresolved gaiji keeps its description in parentheses after it. For
                    ' example, a cell "※" with Gaiji "X" is written as "※(X)".
                    If c.Gaiji <> "" Then
                        If Me.Root.bRubyHan Then
                            ret.Append("(" & c.Gaiji & ")")
                        Else
                            ret.Append("（" & c.Gaiji & "）")
                        End If
                    End If
                End If

                ' Children are emitted just after cell Pos-1, which is where they stood in the
                ' source. A child with Pos 0 never matches here.
                For Each child As cALine In Me.Children
                    If Not child.Enabled Or child.Picture <> "" Then Continue For
                    If Not child.Pos = i + 1 Then Continue For
                    ' An enabled child without ChangeText is written recursively, without a
                    ' newline, inside full-width parentheses. This is how unhandled annotations
                    ' and non-img HTML tags reach the output.
                    If child.ChangeText = "" Then
                        ret.Append("（")
                        child.WriteLine(ret, False)
                        ret.Append("）")
                        Continue For
                    End If
                    ' Kanbun marks and okurigana are written at half size.
                    If child.bSmallText Then ret.Append("<span style=""font-size: 50%"">")
                    ret.Append(child.ChangeText)
                    If child.bSmallText Then ret.Append("</span>")
                Next
            Next

            ' Closes any spans still open, so each line's markup is self-contained.
            If Not textSizeTag = 0 Then
                ret.Append("</span>")
                textSizeTag = 0
            End If
            If bLine Then
                ret.Append("</span>")
                bLine = False
            End If
            If bItalic Then
                ret.Append("</span>")
                bItalic = False
            End If
            If bBold Then
                ret.Append("</span>")
                bBold = False
            End If
            ' Recursive calls for children pass False, so child text stays on the parent's line.
            If bCrlf Then ret.Append(vbCrLf)
        End Sub
    End Class

    ''' <summary>
    ''' One character cell. Annotation handlers fill its formatting fields, and WriteLine reads
    ''' them.
    ''' </summary>
    Public Class cAChar
        ''' <summary>
        ''' Character classes used to group a ruby base in SetRubi and to trim author names in
        ''' TrimEng.
        ''' </summary>
        Public Enum eCharMode
            None
            Space
            Numeric
            English
            Kana
            Kanji
        End Enum

        ''' <summary>
        ''' Underline styles that SetLineMode records. WriteLine tests only None versus not None.
        ''' </summary>
        Public Enum eLineMode
            None
            Line
            DoubleLine
            Dot
            Dash
            DashDot
            DashDotDot
            Cancel
            Under
            Wave
            MAX = 9
        End Enum

        Public Root As CAozora
        Public s As String = ""
        ''' <summary>
        ''' A relative size in steps that WriteLine renders as 20% each. 0 is body size.
        ''' </summary>
        Public Size As Integer = 0
        Public Bold As Boolean = False
        Public Italic As Boolean = False
        ''' <summary>
        ''' Receives the integer 0 that SetAligen stores for all of its forms.
        ''' </summary>
        Public Aligen As Integer = 0
        Public dot As String = ""
        Public LineMode As eLineMode = eLineMode.None
        Public bTateNakaYoko As Boolean = False
        ''' <summary>
        ''' When either ni or Ku is set, IsCharMode returns None, so the cell never stops a ruby
        ''' base scan.
        ''' </summary>
        Public ni As Boolean = False
        Public Ku As Boolean = False
        ''' <summary>
        ''' The description SetGaiji could not resolve. WriteLine prints it in parentheses after the
        ''' character.
        ''' </summary>
        Public Gaiji As String = ""
        ''' <summary>
        ''' Set only on the first base cell of a reading. BaseCount is how many cells WriteLine
        ''' groups under Rubi.
        ''' </summary>
        Public Rubi As String = ""
        Public BaseCount As Integer = 0

        Public Sub New(ByRef Root As CAozora, ByVal s As String)
            Me.Root = Root
            Me.s = s
        End Sub
        ''' <summary>
        ''' Instance shortcut for the shared overload taking a cell.
        ''' </summary>
        Public Function IsCharMode() As eCharMode
            Return IsCharMode(Me)
        End Function
        ''' <summary>
        ''' Flagged cells are None. Otherwise the character itself decides.
        ''' </summary>
        Public Shared Function IsCharMode(ByRef c As cAChar) As eCharMode
            If c.Ku Or c.ni Then Return eCharMode.None
            Return IsCharMode(c.s)
        End Function
        ''' <summary>
        ''' Tests run in order. Empty, "ー" and "～" are None, so they join any run. The kanji range
        ''' plus ※ and 々 count as Kanji. Then come spaces and IsNumeric digits. ASCII and full-width
        ''' letters, with the listed punctuation, count as English. Everything else, including other
        ''' punctuation, is Kana.
        ''' </summary>
        Public Shared Function IsCharMode(ByVal s As String) As eCharMode
            If s = "" Or s = "ー" Or s = "～" Then Return eCharMode.None
            If (s >= "一" And s <= "龠") Or s = "※" Or s = "々" Then Return eCharMode.Kanji
            If s = " " Or s = "　" Then Return eCharMode.Space
            If IsNumeric(s) Then Return eCharMode.Numeric
            If (s >= "A" And s <= "z") Or s = "." Or s = "," Or s = ":" Or s = ";" Or s = "?" Or s = "!" Or s = "-" Or s = "+" Or s = "/" Then Return eCharMode.English
            If (s >= "Ａ" And s <= "ｚ") Or s = "．" Or s = "，" Or s = "：" Or s = "；" Or s = "？" Or s = "！" Or s = "－" Or s = "＋" Then Return eCharMode.English
            Return eCharMode.Kana
        End Function
        ''' <summary>
        ''' Looks the description up in the gaiji table first, then tries a series of known
        ''' wordings. It returns True once the cell's text is replaced. Otherwise it records the
        ''' description in Gaiji, logs it, and returns False, which CalcTag uses to decide whether
        ''' to disable the annotation.
        ''' </summary>
        Public Function SetGaiji(ByVal memo As String, ByRef gaijiTable As CGaiji)
            If gaijiTable IsNot Nothing AndAlso gaijiTable.Table.ContainsKey(memo) Then
                Me.s = gaijiTable.Table(memo)
                Return True
            End If
            ' Iteration-mark descriptions all become "々".
            If memo.Contains("二の字点") Or memo.Contains("ゆすり点") Or memo.Contains("揺すり点") Then
                Me.s = "々"
                Return True
            End If
            If memo.Contains("変体仮名") Then
                Me.s = memo.Replace("変体仮名", "")
                Return True
            End If
            If memo.Contains("歌記号") Then
                Me.s = "♪"
                Return True
            End If
            If memo.Contains("疑問符感嘆符") OrElse memo.Contains("疑問感嘆符") Or memo.Contains("？！") Or memo.Contains("?!") Then
                Me.s = "?!"
                Return True
            End If
            If memo.Contains("感嘆符疑問符") OrElse memo.Contains("感嘆疑問符") Or memo.Contains("！？") Or memo.Contains("!?") Then
                Me.s = "!?"
                Return True
            End If
            ' The three-mark tests precede the two-mark ones, because "！！！" also contains "！！".
            If memo.Contains("感嘆符三つ") Or memo.Contains("！！！") Or memo.Contains("!!!") Then
                Me.s = "!!!"
                Return True
            End If
            If memo.Contains("感嘆符二つ") Or memo.Contains("！！") Or memo.Contains("!!") Then
                Me.s = "!!"
                Return True
            End If
            If memo.Contains("疑問符三つ") Or memo.Contains("？？？") Or memo.Contains("???") Then
                Me.s = "???"
                Return True
            End If
            If memo.Contains("疑問符二つ") Or memo.Contains("？？") Or memo.Contains("??") Then
                Me.s = "??"
                Return True
            End If
            If memo.Contains("二分ダーシ") Then
                Me.s = "–"
                Return True
            End If
            ' Bare kanbun marks keep their own text.
            If memo = "一" Or memo = "二" Or memo = "レ" Then
                Me.s = memo
                Return True
            End If
            If memo.Contains("始め二重パーレン") Or memo.Contains("始め二重括弧") Or memo.Contains("二重かっこ開く") Then
                Me.s = "(("
                Return True
            End If
            If memo.Contains("終わり二重パーレン") Or memo.Contains("終り二重パーレン") Or memo.Contains("終わり二重括弧") Or memo.Contains("終り二重括弧") Or memo.Contains("二重かっこ閉じ") Then
                Me.s = "))"
                Return True
            End If
            ' Small kana: quote brackets are removed, the last character is taken and converted
            ' with StrConv, and Size is set to -1, which renders at 80%. For example, "小書き片仮名ケ"
            ' gives ケ.
            If memo.Contains("小書き平仮名") Then
                Dim t As String = memo.Replace("「", "").Replace("」", "")
                t = t.Substring(t.Length - 1, 1)
                t = StrConv(t, VbStrConv.Hiragana)
                Me.s = t
                Me.Size = -1
                Return True
            ElseIf memo.Contains("小書き片仮名") Then
                Dim t As String = memo.Replace("「", "").Replace("」", "")
                t = t.Substring(t.Length - 1, 1)
                t = StrConv(t, VbStrConv.Katakana)
                Me.s = t
                Me.Size = -1
                Return True
            ElseIf memo.Contains("小書き濁点付き片仮名") Then
                Dim t As String = memo.Replace("「", "").Replace("」", "")
                t = t.Substring(t.Length - 1, 1)
                t = StrConv(StrConv(t, VbStrConv.Narrow) & "ﾞ", VbStrConv.Uppercase)
                Me.s = t
                Me.Size = -1
                Return True
            ElseIf memo.Contains("小書き") Then
                Dim t As String = memo.Replace("「", "").Replace("」", "")
                t = t.Substring(t.Length - 1, 1)
                Me.s = t
                Me.Size = -1
                Return True
            End If

            ' No rule matched. The character is kept, and the description is printed beside it
            ' later.
            Me.Gaiji = memo
            If Root.log IsNot Nothing Then Root.log.WriteLine(vbTab & "不明外字=" & memo)
            Console.WriteLine("　不明外字=" & memo)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Top-level lines in output order. ReadText, ReadXml and ReadUnkown add to it, and Dispose
    ''' empties it.
    ''' </summary>
    Public Lines As ArrayList = New ArrayList
    Public ErrMsg As String = ""
    Public GaijiTable As CGaiji
    Public AccentTable As CAccent
    ''' <summary>
    ''' Encoding name for ReadText. If GetEncoding rejects it, "SHIFT-JIS" is used instead.
    ''' </summary>
    Public Encording As String = "shift_jis"
    Public objOwner As frmMain
    ''' <summary>
    ''' Passed through to Arc.GetArchiveMem as given.
    ''' </summary>
    Public bZipKakko As Boolean
    Public FileMode As frmMain.eFileMode
    Public OpenPath As String
    ''' <summary>
    ''' Block state that SetStart and SetEnd write. CalcTag copies it into every line built
    ''' afterwards.
    ''' </summary>
    Public Indent As Integer = 0
    Public bBottomFit As Boolean = False
    Public bBottomUp As Boolean = False
    Public BottomSpace As Integer = 0
    ''' <summary>
    ''' When False, ReadText neither extracts the title and author nor removes the memo block.
    ''' ReadTextBuilder then stores every character as plain text with no child spans.
    ''' </summary>
    Public bAozoraTag As Boolean = True
    ''' <summary>
    ''' A request that ReadText may override. It stays True only if at least two all-hyphen lines
    ''' appear in the first 50 lines, and it is turned off after the first removed block.
    ''' </summary>
    Public bMemoDelete As Boolean = True
    ''' <summary>
    ''' Skips feed items whose title starts with "AD:", "PR:" or "[PR]".
    ''' </summary>
    Public bAdSkip As Boolean = True
    Public bRssFigure As Boolean = True
    ''' <summary>
    ''' Image size threshold in pixels, applied to width and height attributes and to the downloaded
    ''' bitmap.
    ''' </summary>
    Public RssFigUnder As Integer = 150
    Public RssIndent As Integer = 2
    ''' <summary>
    ''' 0 writes ruby markup, 1 writes the reading in parentheses after the base, and higher values
    ''' write the base only.
    ''' </summary>
    Public RubyMode As Integer = 0
    ''' <summary>
    ''' Chooses half-width over full-width parentheses for readings and gaiji notes.
    ''' </summary>
    Public bRubyHan As Boolean = True
    Public Title As String
    Public Author As String
    Public Book As String
    ''' <summary>
    ''' Optional log of unhandled annotations and unknown gaiji. It is skipped when Nothing.
    ''' </summary>
    Public log As System.IO.StreamWriter
    ''' <summary>
    ''' The read loops poll this after Application.DoEvents, so the UI can stop a long read. Each
    ''' read method clears it on entry.
    ''' </summary>
    Public bCancel As Boolean = False
    Public bRssPageBreak As Boolean = False
    Public bRssLink As Boolean = True
    ''' <summary>
    ''' Space-separated text markers that bracket the wanted part of a web page. An empty start
    ''' marker means capture begins at &lt;body or &lt;/head. An empty end marker means capture runs
    ''' to the end.
    ''' </summary>
    Public HtmlActiveStart As String = ""
    Public HtmlActiveEnd As String = ""
    ''' <summary>
    ''' Working copies that ReadHtml and AppendHtmlLine actually read. ReadXml rebuilds them per
    ''' item from the public fields.
    ''' </summary>
    Private strHtmlActiveStart As String = ""
    Private strHtmlActiveEnd As String = ""
    Public HtmlTitle As String
    Public RssTitle As String
    Public RssPubDate As String
    ''' <summary>
    ''' Xml2List sets this from the feed. ReadHtml falls back to it when a page gives no usable
    ''' charset meta tag.
    ''' </summary>
    Public RssEnc As String = "utf8"

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores the gaiji table that CalcTag and SetGaiji consult, and the accent table ReadText
    ''' applies to each line.
    ''' </summary>
    Public Sub New(ByRef GaijiTable As CGaiji, ByRef AccentTable As CAccent)
        Me.GaijiTable = GaijiTable
        Me.AccentTable = AccentTable
    End Sub
    ''' <summary>
    ''' Walks every line tree to break its Root and Parent references and to dispose its bitmaps,
    ''' then empties Lines.
    ''' </summary>
    Public Sub Dispose()
        For Each a As cALine In Me.Lines
            Dispose(a)
        Next
        Me.Lines.Clear()
    End Sub
    ''' <summary>
    ''' Children first, then this node's cells, references and Figure.
    ''' </summary>
    Public Sub Dispose(ByRef aline As cALine)
        For Each b As cALine In aline.Children
            Dispose(b)
        Next
        aline.Children.Clear()
        For Each ac As cAChar In aline.AChars
            ac.Root = Nothing
        Next
        aline.AChars.Clear()
        aline.Root = Nothing
        aline.Parent = Nothing
        If Not aline.Figure Is Nothing Then
            aline.Figure.Dispose()
        End If
        aline.Figure = Nothing
    End Sub

    ''' <summary>
    ''' Downloads to a temporary file, parses it by content type, and deletes the file whether or
    ''' not parsing succeeded.
    ''' </summary>
    Public Function Download(ByRef rOwner As frmMain, ByVal url As String, ByRef rProgressBar As ProgressBar, ByRef txtBox As TextBox) As Boolean
        bCancel = False

        Dim temp As String = Download(rOwner, url)
        If temp = "" Then Return False

        Dim b As Boolean = ReadUnkown(rOwner, temp, url, rProgressBar, txtBox)
        Kill(temp)
        Return b
    End Function

    ''' <summary>
    ''' Returns the temporary file's path, or "" with ErrMsg copied from AozoraCard. On failure the
    ''' empty temporary file is deleted.
    ''' </summary>
    Public Function Download(ByRef rOwner As frmMain, ByVal url As String) As String
        Me.ErrMsg = ""
        Dim temp As String = System.IO.Path.GetTempFileName()
        If Not rOwner.AozoraCard.Download(url, temp) Then
            Me.ErrMsg = rOwner.AozoraCard.ErrMsg
            Kill(temp)
            Return ""
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Sniffs the file's format and dispatches to the matching reader. Title and Author come from
    ''' the feed or page title for web content.
    ''' </summary>
    Public Function ReadUnkown(ByRef rOwner As frmMain, ByVal file As String, ByVal url As String, ByRef rProgressBar As ProgressBar, ByRef txtBox As TextBox) As Boolean
        bCancel = False

        ' Resets the working markers so markers substituted for an earlier feed item do not carry
        ' over.
        strHtmlActiveStart = Me.HtmlActiveStart
        strHtmlActiveEnd = Me.HtmlActiveEnd

        Me.FileMode = Me.GetFileMode(file)
        Select Case FileMode
            Case frmMain.eFileMode.XML
                If Me.ReadXml(rOwner, file, rProgressBar, txtBox) Then
                    Me.Title = RssTitle & " " & RssPubDate
                    Me.Author = RssTitle
                    Return True
                End If
                Me.ErrMsg = "有効なRSSフィードを抽出できませんでした。"
                Return False
            Case frmMain.eFileMode.HTML
                Dim lstLines As ArrayList = Me.ReadHtml(rOwner, file, url, rProgressBar, txtBox)
                ' ReadHtml always returns at least its initial empty line, so only a count above 1
                ' means text was captured.
                If lstLines.Count > 1 Then
                    For Each a As Object In lstLines
                        Me.Lines.Add(a)
                    Next
                    Me.Title = HtmlTitle
                    Me.Author = HtmlTitle
                    Return True
                End If
                Return False
            ' For an archive, only the first text entry reported by GetArcAozoraFile is read,
            ' through the archive path of ReadText.
            Case frmMain.eFileMode.Lha, frmMain.eFileMode.Zip, frmMain.eFileMode.Rar
                Dim ArcMode As Arc.eArcMode = Me.FileMode
                Dim lstFiles As ArrayList = rOwner.GetArcAozoraFile(ArcMode, file)
                If lstFiles.Count = 0 Then Me.ErrMsg = "圧縮ファイル中にテキストが見つかりませんでした。" : Return False
                Dim FileName As String = lstFiles(0).szFileName
                Dim Len As UInteger = lstFiles(0).dwOriginalSize
                lstFiles.Clear()
                Return Me.ReadText(rOwner, Nothing, Me.FileMode, file, FileName, Len, rProgressBar, False, Me.log)
            Case frmMain.eFileMode.Text
                Me.ErrMsg = "対応していないデータ形式です。"
                Return False
            Case Else
                Me.ErrMsg = "対応していないデータ形式です。"
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Sniffs the format from the first 2001 bytes. HTML is tested before XML, so an XHTML page
    ''' with an XML declaration counts as HTML. The "pk" prefix, "-lh" at offset 2 and the "rar"
    ''' prefix identify archives.
    ''' </summary>
    Public Function GetFileMode(ByVal file As String) As frmMain.eFileMode
        Try
            Dim fs As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            Dim buff(2000) As Byte
            fs.Read(buff, 0, buff.Length)
            fs.Close()
            fs.Dispose()
            ' The ASCII decoder maps bytes above 127 to "?". Lowercasing lets signatures such as
            ' "PK" and "Rar" match in lower case.
            Dim head = System.Text.Encoding.ASCII.GetString(buff).ToLower()
            If head.Contains("<html") Then Return frmMain.eFileMode.HTML
            If head.Contains("<?xml ") Then Return frmMain.eFileMode.XML
            If head.Substring(0, 2) = "pk" Then Return frmMain.eFileMode.Zip
            If head.Substring(2, 3) = "-lh" Then Return frmMain.eFileMode.Lha
            If head.Substring(0, 3) = "rar" Then Return frmMain.eFileMode.Rar
            Return frmMain.eFileMode.Text
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' For each item, writes a title line, a date line and either the linked page's text or the
    ''' description's text, followed by a separator line. Returns False only when Xml2List found no
    ''' items.
    ''' </summary>
    Public Function ReadXml(ByRef rOwner As frmMain, ByVal xmlFile As String, ByRef rProgressBar As ProgressBar, ByRef txtBox As TextBox) As Boolean
        bCancel = False

        Dim lstItems As ArrayList = Xml2List(xmlFile)
        If lstItems.Count = 0 Then Return False

        Me.Author = Me.RssTitle
        Me.Title = Me.RssTitle & " " & Me.RssPubDate

        Me.FileMode = frmMain.eFileMode.XML
        Me.Lines.Clear()

        ' The progress bar counts items here, not bytes.
        rProgressBar.Value = 0
        rProgressBar.Maximum = lstItems.Count
        rProgressBar.Visible = True

        Dim curItem As cALine
        For Each obj As sRssItem In lstItems
            Application.DoEvents()
            If bCancel Then Exit For

            ' A linked page read by ReadHtml leaves the bar at its own length, possibly full.
            If rProgressBar.Value < rProgressBar.Maximum Then rProgressBar.Value += 1
            Application.DoEvents()
            ' Only titles longer than three characters are checked, which keeps the four-character
            ' Substring in range.
            If Me.bAdSkip Then
                If obj.Title.Length > 3 Then
                    If UCase(obj.Title.Substring(0, 3)) = "AD:" Then Continue For
                    If UCase(obj.Title.Substring(0, 3)) = "PR:" Then Continue For
                    If UCase(obj.Title.Substring(0, 4)) = "[PR]" Then Continue For
                End If
            End If
            If Me.Lines.Count > 0 Then curItem = CType(Me.Lines(Me.Lines.Count - 1), cALine)
            ' The title is written at size 2 (140%), and the date and link at -2 (60%), without
            ' indent.
            curItem = Me.AppendRssLine(Me, Nothing, obj.Title, 2, 0)
            curItem.bPageBreak = False
            Me.Lines.Add(curItem)
            If txtBox IsNot Nothing Then
                txtBox.AppendText(vbCrLf)
                txtBox.AppendText(" タイトル：" & obj.Title)
            End If

            curItem = Me.AppendRssLine(Me, Nothing, obj.PubDate, -2, 0)
            curItem.bPageBreak = False
            Me.Lines.Add(curItem)

            ' When bRssLink is off, the link is written as text. When it is on, the page is
            ' downloaded and parsed. A page that yields text replaces the description, and the
            ' loop moves to the next item.
            If obj.Link <> "" Then
                If Not Me.bRssLink Then
                    curItem = Me.AppendRssLine(Me, Nothing, obj.Link, -2, 0)
                    curItem.bPageBreak = False
                    Me.Lines.Add(curItem)
                Else
                    ' The temporary file is deleted below on the success path and on the no-text
                    ' path.
                    Dim temp As String = Me.Download(rOwner, obj.Link)
                    If temp = "" Then
                        curItem = Me.AppendRssLine(Me, Nothing, obj.Link, -2, 0)
                        curItem.bPageBreak = False
                        Me.Lines.Add(curItem)
                        curItem = Me.AppendRssLine(Me, Nothing, "《リンク先にアクセスできませんでした》", -2, 0)
                        curItem.bPageBreak = False
                        Me.Lines.Add(curItem)
                    Else
                        Dim rssDate As DateTime
                        ' The working markers passed implicitly to ReadHtml are rebuilt from the
                        ' configured values, each replacement applied to the result of the one
                        ' before. The feed-level RssPubDate is parsed here, not the item's own date.
                        strHtmlActiveStart = Me.HtmlActiveStart
                        strHtmlActiveEnd = Me.HtmlActiveEnd
                        If DateTime.TryParse(Me.RssPubDate, rssDate) Then
                            strHtmlActiveStart = strHtmlActiveStart.Replace("%d0", rssDate.ToString("yy-MM-dd"))
                            strHtmlActiveEnd = strHtmlActiveEnd.Replace("%d0", rssDate.ToString("yy-MM-dd"))
                            strHtmlActiveStart = strHtmlActiveStart.Replace("%d1", rssDate.ToString("yy/MM/dd"))
                            strHtmlActiveEnd = strHtmlActiveEnd.Replace("%d1", rssDate.ToString("yy/MM/dd"))
                        End If
                        ' "%t" is replaced by the item title.
                        strHtmlActiveStart = strHtmlActiveStart.Replace("%t", obj.Title)
                        strHtmlActiveEnd = strHtmlActiveEnd.Replace("%t", obj.Title)
                        Dim marge As ArrayList = Me.ReadHtml(rOwner, temp, obj.Link, rProgressBar, txtBox)
                        ' Greater than 1 for the same reason as in ReadUnkown: the first returned
                        ' line is always the empty starting line.
                        If marge.Count > 1 Then
                            For Each a As Object In marge
                                Me.Lines.Add(a)
                            Next
                            curItem = Me.AppendRssLine(Me, Nothing, "", 0, Me.RssIndent)
                            curItem.bPageBreak = Me.bRssPageBreak
                            Me.Lines.Add(curItem)
                            Kill(temp)
                            Continue For
                        End If

                        ' Reached when the page gave no text. The link and a note are written, and
                        ' the description is then used instead.
                        curItem = Me.AppendRssLine(Me, Nothing, obj.Link, -2, 0)
                        curItem.bPageBreak = False
                        Me.Lines.Add(curItem)
                        curItem = Me.AppendRssLine(Me, Nothing, "《リンク先からテキストを取得できませんでした》", -2, 0)
                        curItem.bPageBreak = False
                        Me.Lines.Add(curItem)
                        Kill(temp)
                    End If
                End If
            End If


            ' Splits the HTML description into text lines and figures. Characters outside tags
            ' build txt, and characters inside "<…>" build memo.
            Dim sr As New IO.StringReader(obj.Description)
            Dim memo As String = ""
            Dim txt As String = ""
            Dim bCrLf As Boolean = False
            Dim bAct = False
            Dim bMemo As Boolean = False
            Do While sr.Peek > 0
                Dim s As String = sr.ReadLine()
                For Each w As Char In s
                    Select Case CStr(w)
                        ' A quote toggles bAct and is kept in whichever buffer is active. While
                        ' bAct is set, "<" and ">" are plain characters.
                        Case """"
                            bAct = Not bAct
                            If bMemo Then
                                memo &= w
                            Else
                                txt &= w
                            End If
                        Case Else
                            ' Outside quotes, "<" starts a tag and ">" ends it. The finished tag
                            ' then decides whether to break the line or insert an image.
                            If Not bAct Then
                                Select Case w
                                    Case "<"
                                        bMemo = True
                                        memo = w
                                    Case ">"
                                        bMemo = False
                                        memo &= w
                                        Dim bImg As Boolean = LCase(memo).Contains("<img ") And Me.bRssFigure
                                        ' An image (when bRssFigure is set), "br /" or "/p" ends
                                        ' the text line. Runs of empty lines collapse. For
                                        ' example, "a<br /><br /><br />b" gives "a", an empty
                                        ' line, then "b", because an empty line is written only
                                        ' after a non-empty one.
                                        If bImg OrElse LCase(memo).Contains("br /") Or LCase(memo).Contains("/p") Then
                                            If (Not bCrLf) Or Not txt = "" Then
                                                curItem = Me.AppendRssLine(Me, Nothing, txt, 0, Me.RssIndent)
                                                curItem.bPageBreak = False
                                                Me.Lines.Add(curItem)
                                                bCrLf = txt = ""
                                            End If
                                            txt = ""
                                        End If
                                        If bImg Then
                                            ' Only gif, jpg, jpeg and png sources are kept. A
                                            ' width or height attribute no larger than RssFigUnder
                                            ' also drops the image before any download.
                                            Dim img As String = CAozoraCard.GetInnerText(memo, "src=")
                                            If txtBox IsNot Nothing Then
                                                txtBox.AppendText(vbCrLf)
                                                txtBox.AppendText(" 挿絵:" & img)
                                            End If
                                            Dim ext As String = System.IO.Path.GetExtension(img.ToLower())
                                            If Not (ext = ".gif" Or ext = ".giff" Or ext = ".jpg" Or ext = ".jpeg" Or ext = ".png") Then
                                                img = ""
                                            End If
                                            Dim strWidth As String = CAozoraCard.GetInnerText(memo, "width=")
                                            If IsNumeric(strWidth) Then
                                                If CInt(strWidth) <= Me.RssFigUnder Then img = ""
                                            End If
                                            Dim strHeight As String = CAozoraCard.GetInnerText(memo, "height=")
                                            If IsNumeric(strHeight) Then
                                                If CInt(strHeight) <= Me.RssFigUnder Then img = ""
                                            End If
                                            If img = "" Then
                                                If txtBox IsNot Nothing Then
                                                    txtBox.AppendText(":SKIP")
                                                End If
                                            Else
                                                ' The downloaded bitmap must exceed RssFigUnder in
                                                ' both width and height. A rejected bitmap is
                                                ' disposed immediately.
                                                Dim cf As Bitmap = rOwner.AozoraCard.DownloadImage(img)
                                                If cf IsNot Nothing AndAlso cf.Width > Me.RssFigUnder AndAlso cf.Height > Me.RssFigUnder Then
                                                    ' The figure hangs as a child at Pos 0 of its own
                                                    ' empty line, with the raw tag kept in Picture.
                                                    curItem = Me.AppendRssLine(Me, Nothing, "", 0, Me.RssIndent)
                                                    curItem.bPageBreak = False
                                                    Me.Lines.Add(curItem)
                                                    Dim figChild As cALine = New cALine(Me, curItem)
                                                    curItem.Children.Add(figChild)
                                                    figChild.Pos = 0
                                                    figChild.Figure = cf
                                                    figChild.Picture = memo
                                                    If txtBox IsNot Nothing Then
                                                        txtBox.AppendText(":適用")
                                                    End If
                                                Else
                                                    If cf IsNot Nothing Then cf.Dispose()
                                                    If txtBox IsNot Nothing Then
                                                        txtBox.AppendText(":SKIP")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case Else
                                        If bMemo Then
                                            memo &= w
                                        Else
                                            txt &= w
                                        End If
                                End Select
                            Else
                                If bMemo Then
                                    memo &= w
                                Else
                                    txt &= w
                                End If
                            End If
                    End Select
                Next
                ' The end of each description source line also flushes the text, with the same
                ' empty-line collapsing.
                If (Not bCrLf) Or Not txt = "" Then
                    curItem = Me.AppendRssLine(Me, Nothing, txt, 0, Me.RssIndent)
                    curItem.bPageBreak = False
                    Me.Lines.Add(curItem)
                    bCrLf = txt = ""
                End If
                txt = ""
            Loop
            ' Separator after the item. It breaks the page only when bRssPageBreak is set.
            curItem = Me.AppendRssLine(Me, Nothing, "", 0, Me.RssIndent)
            curItem.bPageBreak = Me.bRssPageBreak
            Me.Lines.Add(curItem)
        Next

        rProgressBar.Visible = False
        Return True
    End Function

    ''' <summary>
    ''' Builds a line from plain text at one size and indent. It does not call CalcTag, so markup
    ''' inside feed text is not interpreted.
    ''' </summary>
    Private Function AppendRssLine(ByRef Aozora As CAozora, ByRef Parent As cALine, ByVal txt As String, ByVal size As Integer, ByVal indent As Integer) As cALine
        Dim al As cALine = New cALine(Aozora, Parent)
        al.Indent = indent
        txt = CharAndSharp(txt)
        For Each s As String In txt
            Dim c As cAChar = al.AddChar(s)
            c.Size = size
        Next
        Return al
    End Function

    ''' <summary>
    ''' The only entity handled: "&amp;nbsp;" becomes a full-width space.
    ''' </summary>
    Private Function CharAndSharp(ByVal txt As String) As String
        txt = txt.Replace("&nbsp;", "　")
        Return txt
    End Function

    ''' <summary>
    ''' Decodes a page, keeps the text between the active markers, and returns it as lines. Headings
    ''' change size, paragraph breaks start new lines, and large images become figure lines.
    ''' </summary>
    Public Function ReadHtml(ByRef rOwner As frmMain, ByVal htmlFile As String, ByVal htmlUrl As String, ByRef rProgressBar As ProgressBar, ByRef txtBox As TextBox) As ArrayList
        bCancel = False

        Dim instream As New IO.FileStream(htmlFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim buff(instream.Length - 1) As Byte
        instream.Read(buff, 0, CInt(instream.Length))
        instream.Close()
        instream.Dispose()

        ' A first ASCII decode finds a <meta> tag mentioning both "text/html" and "charset=". The
        ' bytes are then decoded again with that charset. Example: content="text/html;
        ' charset=EUC-JP" selects euc-jp.
        Dim txt = System.Text.Encoding.ASCII.GetString(buff)
        Dim metaTag As String = ""
        Dim i As Integer = 0
        Do While i < txt.Length
            txt = txt.Substring(i)
            Dim i1 = InStr(LCase(txt), "<meta")
            If i1 <= 0 Then metaTag = "" : Exit Do
            txt = txt.Substring(i1 - 1)
            i = InStr(LCase(txt), ">")
            metaTag = txt.Substring(0, i).ToLower()
            If metaTag.Contains("text/html") And metaTag.Contains("charset=") Then Exit Do
        Loop
        If metaTag.Contains("utf8") Or
            metaTag.Contains("utf-8") Then
            txt = System.Text.Encoding.UTF8.GetString(buff)
        ElseIf metaTag.Contains("euc-jp") Then
            txt = System.Text.Encoding.GetEncoding("euc-jp").GetString(buff)
        ElseIf metaTag.Contains("shift_jis") Or
            metaTag.Contains("shift-jis") Then
            txt = System.Text.Encoding.GetEncoding("shift_jis").GetString(buff)
        ElseIf Me.RssEnc = "utf8" Then
            txt = System.Text.Encoding.UTF8.GetString(buff)
        Else
            txt = System.Text.Encoding.GetEncoding(Me.RssEnc).GetString(buff)
        End If

        Dim lstLines As New ArrayList
        ' The first line is created and listed before any text arrives. Callers rely on this when
        ' they test Count > 1.
        Dim curItem As cALine = New cALine(Me, Nothing)
        curItem.Indent = Me.RssIndent
        lstLines.Add(curItem)

        Dim sr As New System.IO.StringReader(txt)
        Dim memo As String = ""
        Dim s As String = ""
        Dim bActiveStart As Boolean = False
        Dim bActiveEnd As Boolean = False
        Dim bScriptOpen As Boolean = False
        Dim bMemo As Boolean = False
        ' From here on, i holds the current heading size that is passed to AppendHtmlLine.
        i = 0
        If rProgressBar IsNot Nothing Then
            rProgressBar.Value = 0
            rProgressBar.Maximum = txt.Length
            rProgressBar.Visible = True
        End If
        Do While sr.Peek > 0
            Application.DoEvents()
            If bCancel Then Exit Do

            Dim bAct As Boolean = False
            Dim ln As String = sr.ReadLine()
            If rProgressBar IsNot Nothing Then
                rProgressBar.Value += ln.Length
            End If
            Application.DoEvents()
            For Each w As Char In ln
                Select Case CStr(w)
                    ' Unlike ReadXml's description parsing, quote characters are dropped here.
                    ' While inside quotes, "<" and ">" count as text.
                    Case """"
                        bAct = Not bAct
                    Case Else
                        If Not bAct Then
                            Select Case w
                                Case "<"
                                    memo = w
                                    bMemo = True
                                Case ">"
                                    memo &= w
                                    bMemo = False
                                    ' Text read before <body or </head is discarded. Capture
                                    ' starts here only when no start marker is configured.
                                    If LCase(memo).Contains("<body") Then
                                        If strHtmlActiveStart = "" Then bActiveStart = True
                                        s = ""
                                    ElseIf LCase(memo).Contains("</head") Then
                                        If strHtmlActiveStart = "" Then bActiveStart = True
                                        s = ""
                                    ElseIf LCase(memo).Contains("<script") Then
                                        bScriptOpen = True
                                        curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, False)
                                        If bActiveEnd Then GoTo exit_do
                                    ElseIf LCase(memo).Contains("</script") Then
                                        s = ""
                                        bScriptOpen = False
                                    ElseIf LCase(memo).Contains("<title") Then
                                        s = ""
                                    ElseIf LCase(memo).Contains("</title") Then
                                        ' The text between <title> and </title> becomes HtmlTitle,
                                        ' which ReadUnkown uses for the title and the author.
                                        Me.HtmlTitle = s
                                        s = ""
                                    ElseIf memo.Length > 3 AndAlso LCase(memo).Substring(0, 2) = "<h" AndAlso IsNumeric(memo.Substring(2, 1)) Then
                                        curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, False)
                                        If bActiveEnd Then GoTo exit_do
                                        i = CInt(memo.Substring(2, 1))
                                        If i < 4 Then i = 1 Else i = -1
                                    ElseIf memo.Length > 4 AndAlso LCase(memo).Substring(0, 3) = "</h" AndAlso IsNumeric(memo.Substring(3, 1)) Then
                                        curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, False)
                                        If bActiveEnd Then GoTo exit_do
                                        i = 0
                                    ElseIf LCase(memo).Contains("<img ") Then
                                        If bScriptOpen Then Continue For
                                        If Not Me.bRssFigure Then Continue For
                                        curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, True)
                                        If bActiveEnd Then GoTo exit_do
                                        Dim img As String = CAozoraCard.GetInnerText(memo, "src=")
                                        Console.WriteLine("　挿絵:" & img)
                                        If txtBox IsNot Nothing Then
                                            txtBox.AppendText(vbCrLf)
                                            txtBox.AppendText("　挿絵:" & img)
                                        End If
                                        Dim ext As String = System.IO.Path.GetExtension(img.ToLower())
                                        If Not (ext = ".gif" Or ext = ".giff" Or ext = ".jpg" Or ext = ".jpeg" Or ext = ".png") Then
                                            img = ""
                                        End If
                                        Dim strWidth As String = CAozoraCard.GetInnerText(memo, "width=")
                                        If IsNumeric(strWidth) Then
                                            If CInt(strWidth) <= Me.RssFigUnder Then img = ""
                                        End If
                                        Dim strHeight As String = CAozoraCard.GetInnerText(memo, "height=")
                                        If IsNumeric(strHeight) Then
                                            If CInt(strHeight) <= Me.RssFigUnder Then img = ""
                                        End If

                                        If img = "" Then
                                            If txtBox IsNot Nothing Then
                                                txtBox.AppendText("<SKIP>")
                                            End If
                                            Continue For
                                        End If
                                        ' Any source without "http:" or "https:" gets everything up
                                        ' to and including the last "/" of htmlUrl prefixed. For
                                        ' example, page ".../a/b.html" with "c.png" gives ".../a/c.png".
                                        If Not img.Contains("http:") And Not img.Contains("https:") Then
                                            Dim im As Integer = InStrRev(htmlUrl, "/")
                                            If im > 0 Then
                                                img = htmlUrl.Substring(0, im) & img
                                            End If
                                        End If
                                        Dim cf As Bitmap = rOwner.AozoraCard.DownloadImage(img)

                                        ' Unlike ReadXml, an image is skipped only when both of
                                        ' its dimensions are below RssFigUnder.
                                        If cf Is Nothing Then
                                            If txtBox IsNot Nothing Then
                                                txtBox.AppendText("<<ERR>>")
                                            End If
                                        ElseIf cf.Width < Me.RssFigUnder AndAlso cf.Height < Me.RssFigUnder Then
                                            If cf IsNot Nothing Then cf.Dispose()
                                            If txtBox IsNot Nothing Then
                                                txtBox.AppendText("<<SKIP>>")
                                            End If
                                        Else
                                            ' The figure line holds one empty cell and a child at
                                            ' Pos 0 carrying the bitmap and the raw tag.
                                            Dim figItem As cALine = New cALine(Me, Nothing)
                                            figItem.bPageBreak = False
                                            figItem.AddChar("")
                                            lstLines.Add(figItem)
                                            Dim figChild As cALine = New cALine(Me, figItem)
                                            figItem.Children.Add(figChild)
                                            figChild.Pos = 0
                                            figChild.Figure = cf
                                            figChild.Picture = memo
                                            If txtBox IsNot Nothing Then
                                                txtBox.AppendText("<<適用>>")
                                            End If
                                        End If
                                    ElseIf LCase(memo).Contains("<p") Or LCase(memo).Contains("<br") Or LCase(memo).Contains("</li") Then
                                        If bScriptOpen Then Continue For
                                        curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, True)
                                        If bActiveEnd Then GoTo exit_do
                                    End If
                                Case Else
                                    If bMemo Then
                                        memo &= w
                                    Else
                                        s &= w
                                    End If
                            End Select
                        Else
                            If bMemo Then
                                memo &= w
                            Else
                                s &= w
                            End If
                        End If
                End Select
            Next
        Loop
' Reached at end of input or via GoTo when an end marker was found. The leftover text is flushed
' only if capture had not ended and no script was open.
exit_do:
        If Not bActiveEnd And Not bScriptOpen Then
            curItem = Me.AppendHtmlLine(bActiveStart, bActiveEnd, lstLines, curItem, s, i, False)
        End If
        sr.Dispose()
        If rProgressBar IsNot Nothing Then
            rProgressBar.Visible = False
        End If
        Return lstLines
    End Function

    ''' <summary>
    ''' Moves pending text into the current line, and gates it with the marker state. bActive and
    ''' bEnded are ReadHtml's locals, passed ByRef. A block containing a start marker switches
    ''' capture on and is itself dropped. A block containing an end marker switches it off for good
    ''' and is also dropped.
    ''' </summary>
    Private Function AppendHtmlLine(ByRef bActive As Boolean, ByRef bEnded As Boolean, ByRef ALineList As ArrayList, ByRef cur As cALine, ByRef txt As String, ByVal size As Integer, ByVal bCrlf As Boolean) As cALine
        ' Markers are matched by substring. For example, a start marker "本文 開始" splits into two
        ' words, and any text block containing either one activates capture.
        If txt <> "" Then
            If Not bActive Then
                If strHtmlActiveStart <> "" Then
                    Dim strStrart() As String = {strHtmlActiveStart}
                    If strHtmlActiveStart.Contains(" ") Then strStrart = strHtmlActiveStart.Split(" ")
                    For Each s As String In strStrart
                        If txt.Contains(s) Then
                            bActive = True
                            txt = ""
                            Return cur
                        End If
                    Next
                End If
            Else
                If strHtmlActiveEnd <> "" Then
                    Dim strEnd() As String = {strHtmlActiveEnd}
                    If strHtmlActiveEnd.Contains(" ") Then strEnd = strHtmlActiveEnd.Split(" ")
                    For Each s As String In strEnd
                        If txt.Contains(s) Then
                            bActive = False
                            bEnded = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        ' Outside the active range, text is thrown away, but the buffer is still cleared so it
        ' cannot leak into a later block.
        If Not bActive Then
            txt = ""
            Return cur
        End If
        txt = CharAndSharp(txt)
        If txt <> "" Then
            For Each s As String In txt
                Dim c As cAChar = cur.AddChar(s)
                c.Size = size
            Next
            txt = ""
        End If
        ' A new line is opened only when the current one has cells. Repeated breaks therefore
        ' never produce empty lines here.
        If bCrlf And cur.AChars.Count > 0 Then
            cur = New cALine(Me, Nothing)
            cur.Indent = Me.RssIndent
            ALineList.Add(cur)
        End If
        Return cur
    End Function

    ''' <summary>
    ''' Collects feed entries from an RSS or Atom file. The first title and first date found belong
    ''' to the feed itself and go to RssTitle and RssPubDate. Later ones belong to the current
    ''' entry.
    ''' </summary>
    Public Function Xml2List(ByVal xmlFile As String) As ArrayList
        bCancel = False

        Me.RssTitle = ""
        Me.RssPubDate = ""

        Dim lstItems As New ArrayList
        Dim instream As New IO.FileStream(xmlFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim buff(instream.Length - 1) As Byte
        instream.Read(buff, 0, CInt(instream.Length))
        instream.Close()
        instream.Dispose()

        ' The whole file is searched for an encoding name, and RssEnc records it for ReadHtml.
        ' With no match, the text stays ASCII-decoded and RssEnc keeps its previous value.
        Dim txt = System.Text.Encoding.ASCII.GetString(buff)
        If LCase(txt).Contains("utf8") Or
            LCase(txt).Contains("utf-8") Then
            txt = System.Text.Encoding.UTF8.GetString(buff)
            Me.RssEnc = "utf8"
        ElseIf LCase(txt).Contains("euc-jp") Then
            txt = System.Text.Encoding.GetEncoding("euc-jp").GetString(buff)
            Me.RssEnc = "euc-jp"
        ElseIf LCase(txt).Contains("shift_jis") Or
            LCase(txt).Contains("shift-jis") Then
            txt = System.Text.Encoding.GetEncoding("shift_jis").GetString(buff)
            Me.RssEnc = "shift_jis"
        End If

        Dim sr As New System.IO.StringReader(txt)
        ' Both flags start True, so the first </title> and the first closing date tag go to the
        ' feed fields.
        Dim bTitle As Boolean = True
        Dim bPubDate As Boolean = True

        Dim obj As sRssItem
        obj.Title = ""
        obj.Description = ""
        obj.PubDate = ""

        lstItems.Clear()
        Dim tag As String = ""
        Dim txt2 As String = ""
        Dim bAct = False
        Dim bTag = False
        Dim bCDATA = False
        Do While sr.Peek > 0
            Application.DoEvents()
            If bCancel Then Exit Do
            Dim ln As String = sr.ReadLine()
            For Each w As Char In ln
                ' Inside CDATA every character is raw text until the buffer ends with "]]>", which
                ' is then cut off. Markup inside a description's CDATA therefore reaches ReadXml
                ' unchanged.
                If bCDATA Then
                    txt2 &= w
                    If txt2.Length >= 3 Then
                        If txt2.Substring(txt2.Length - 3) = "]]>" Then
                            txt2 = txt2.Substring(0, txt2.Length - 3)
                            bCDATA = False
                        End If
                    End If
                    Continue For
                ElseIf CStr(w) = """" Then
                    bAct = Not bAct
                    If Not bTag Then txt2 &= w
                    Continue For
                ElseIf Not bAct Then
                    Select Case w
                        Case "<"
                            tag = w
                            bTag = True
                        Case ">"
                            tag &= w
                            bTag = False
                            ' A new entry or the end of a source block starts a fresh entry.
                            If LCase(tag).Contains("<item") Or LCase(tag).Contains("<entry") Or LCase(tag).Contains("</source") Then
                                obj.Title = ""
                                obj.PubDate = ""
                                obj.Description = ""
                                obj.Link = ""
                            ElseIf LCase(tag).Contains("<title") Then
                                obj.Title = ""
                                txt2 = ""
                            ElseIf LCase(tag).Contains("</title") Then
                                ' Trims the collected title text after turning tabs into spaces.
                                If bTitle Then
                                    Me.RssTitle = Trim(txt2.Replace(vbTab, " "))
                                    bTitle = False
                                Else
                                    obj.Title = Trim(txt2.Replace(vbTab, " "))
                                End If
                                txt2 = ""
                            ElseIf LCase(tag).Contains("<pubdate") Or LCase(tag).Contains("<dc:date") Or LCase(tag).Contains("<updated") Then
                                obj.PubDate = ""
                                txt2 = ""
                            ElseIf LCase(tag).Contains("</pubdate") Or LCase(tag).Contains("</dc:date") Or LCase(tag).Contains("</updated") Then
                                If bPubDate Then
                                    Me.RssPubDate = Trim(txt2.Replace(vbTab, " "))
                                    bPubDate = False
                                Else
                                    obj.PubDate = Trim(txt2.Replace(vbTab, " "))
                                End If
                                txt2 = ""
                            ElseIf LCase(tag).Contains("<description /") Or LCase(tag).Contains("<description/") Or LCase(tag).Contains("</description") Or LCase(tag).Contains("</content") Then
                                txt2 = txt2.Replace("&lt;", "<")
                                txt2 = txt2.Replace("&gt;", ">")
                                txt2 = txt2.Replace("&alpha;", "α")
                                txt2 = txt2.Replace("&amp;nbsp;", "　")
                                txt2 = txt2.Replace("&amp;", "&")
                                obj.Description = Trim(txt2.Replace(vbTab, " "))
                                ' An empty description is stored as " ", so the entry still counts
                                ' as complete in the check below.
                                If obj.Description = "" Then obj.Description = " "
                                txt2 = ""
                            ElseIf LCase(tag).Contains("<description") Or LCase(tag).Contains("<content") Then
                                obj.Description = ""
                                txt2 = ""
                            ElseIf LCase(tag).Contains("<link") Then
                                ' An Atom self-closing link carries the address in href. An RSS
                                ' link is the text before </link>.
                                If tag.Contains("/>") Then
                                    obj.Link = CAozoraCard.GetInnerText(tag, "href=")
                                Else
                                    obj.Link = ""
                                End If
                                txt2 = ""
                            ElseIf LCase(tag).Contains("</link") Then
                                obj.Link = Trim(txt2.Replace(vbTab, " "))
                                txt2 = ""
                            ElseIf LCase(tag).Contains("</item") Then
                                ' At </item the entry is added if it has a title and a date, even
                                ' without a description.
                                If Not obj.Title = "" And Not obj.PubDate = "" Then lstItems.Add(obj)
                                obj.Title = ""
                                obj.PubDate = ""
                                obj.Description = ""
                                obj.Link = ""
                            End If
                            ' After any tag, an entry with title, date and description is added at
                            ' once and cleared. An item closing later is then empty and is not
                            ' added twice.
                            If Not obj.Title = "" And Not obj.PubDate = "" And Not obj.Description = "" Then
                                lstItems.Add(obj)
                                obj.Title = ""
                                obj.PubDate = ""
                                obj.Description = ""
                                obj.Link = ""
                            End If
                            ' Opening tags keep the collected text. Only closing tags clear it.
                            If Not tag.Substring(0, 2) = "</" Then Continue For
                            txt2 = ""
                        Case Else
                            If bTag Then
                                tag &= w
                                ' The tag buffer becomes exactly "<![CDATA[" when a CDATA section
                                ' starts.
                                If tag = "<![CDATA[" Then
                                    bCDATA = True
                                    tag = ""
                                End If
                            Else
                                txt2 &= w
                            End If
                    End Select
                Else
                    If bTag Then
                        tag &= w
                    Else
                        txt2 &= w
                    End If
                End If
            Next
        Loop

        Return lstItems
    End Function

    ''' <summary>
    ''' Prepares a byte buffer and a reader, then hands off to the stream overload. A plain text
    ''' file is read directly. Anything else is extracted with Arc.GetArchiveMem, unless the caller
    ''' already supplied the bytes.
    ''' </summary>
    Public Function ReadText(ByRef rOwner As frmMain, ByRef buff() As Byte, ByVal newFileMode As frmMain.eFileMode, ByVal OpenPath As String, ByVal rFilename As String, ByVal rSize As UInteger, ByRef rProgressBar As ProgressBar, ByVal bTitleOnly As Boolean, ByRef log As System.IO.StreamWriter) As Boolean
        Me.objOwner = rOwner
        Me.FileMode = newFileMode
        Me.OpenPath = OpenPath
        Me.log = log
        Dim enc As System.Text.Encoding
        ' GetEncoding throws for an unknown name, in which case Shift-JIS is used.
        Try
            enc = System.Text.Encoding.GetEncoding(Me.Encording)
        Catch ex As Exception
            enc = System.Text.Encoding.GetEncoding("SHIFT-JIS")
        End Try
        ' A plain text file is decoded and re-encoded so that both sources go through the same
        ' MemoryStream path below.
        If buff Is Nothing Then
            If newFileMode = frmMain.eFileMode.Text Then
                Dim fn As System.IO.StreamReader
                Dim txt As String
                Try
                    fn = New System.IO.StreamReader(OpenPath, enc)
                Catch ex As Exception
                    Return False
                End Try
                txt = fn.ReadToEnd
                buff = enc.GetBytes(txt)
                fn.Close()
                fn.Dispose()
            Else
                buff = Arc.GetArchiveMem(CType(newFileMode, Arc.eArcMode), rOwner.Handle, OpenPath, System.IO.Path.GetDirectoryName(rFilename), System.IO.Path.GetFileName(rFilename), rSize, Me.bZipKakko)
            End If
        End If
        ' A missing or empty buffer means nothing can be read.
        If buff Is Nothing OrElse buff.Length = 0 Then Return False
        Dim fs As System.IO.MemoryStream
        Dim fn2 As System.IO.StreamReader
        Try
            fs = New System.IO.MemoryStream(buff)
            fn2 = New System.IO.StreamReader(fs, enc)
        Catch ex As Exception
            Return False
        End Try
        Return Me.ReadText(fn2, rProgressBar, bTitleOnly)
    End Function
    ''' <summary>
    ''' Reads in up to three passes over one seekable stream. The first checks for a dashed memo
    ''' block, the second extracts title, author and source, and the third builds Lines. With
    ''' bTitleOnly, it stops after the second pass.
    ''' </summary>
    Public Function ReadText(ByVal fn As System.IO.StreamReader, ByRef rProgressBar As ProgressBar, ByVal bTitleOnly As Boolean) As Boolean
        bCancel = False

        If rProgressBar IsNot Nothing Then rProgressBar.Value = 0
        ' The memo block is removed only when at least two all-hyphen lines appear among the first
        ' 50 lines. The loop still reads the stream to its end.
        If Me.bAozoraTag And Me.bMemoDelete Then
            'テキスト内にメモがどれくらい書かれているかチェック
            Dim i As Integer = 0
            Dim iMemo As Integer = 0
            Do Until fn.EndOfStream
                Dim s As String = fn.ReadLine()
                If Me.bMemoDelete And i < 50 Then
                    i += 1
                    If Left(s, 1) = "-" And s.Replace("-", "") = "" Then iMemo += 1
                End If
            Loop
            Me.bMemoDelete = iMemo >= 2
        End If

        Dim Memo As String = ""
        ' Header pass. Lines before the first dashed line, or before the first blank after a name
        ' was collected, are title and author candidates. After that, a "底本：" line gives Book.
        If Me.bAozoraTag Then
            fn.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            Me.Book = ""
            Dim bName As Boolean = False
            Dim nameList As New ArrayList
            Dim name1Pend As String = ""
            ' The loop ends only at end of stream, so a "底本：" line anywhere after the header is
            ' seen.
            Do Until fn.EndOfStream
                Dim s As String = Trim(fn.ReadLine())
                If Not bName Then
                    'タイトルトップ
                    If Left(s, 1) = "-" Or nameList.Count > 0 And s = "" Then
                        bName = True
                    ElseIf Not s Is Nothing AndAlso s.Length > 0 Then
                        ' A line whose first character gives a negative Asc value is a name
                        ' candidate. Any other non-empty line is kept in name1Pend, and the last
                        ' such line wins.
                        If Asc(Left(s, 1)) < 0 Then
                            nameList.Add(s)
                        Else
                            name1Pend = s
                        End If

                    End If
                ElseIf Not s = "" AndAlso Left(s, 3) = "底本：" Then
                    Me.Book = TrimRubi(Mid(s, 4))
                End If
            Loop
            ' A single name preceded by another header line takes that line as the first name.
            If nameList.Count = 1 And Not name1Pend = "" Then
                nameList.Insert(0, name1Pend)
            End If
            Me.Title = ""
            Me.Author = ""
            Dim bSep As Boolean = False
            For Each s As String In nameList
                ' The first candidate containing "／" (but not "序") is split there. The part before
                ' it, with "著" or "作" suffixes and "著者" or "作" prefixes removed, becomes Author,
                ' and that line is dropped from nameList.
                If s.Contains("／") And Not s.Contains("序") Then
                    Dim sp() As String = s.Split("／")
                    bSep = True
                    Me.Author = sp(0)
                    If Me.Author.Length >= 1 AndAlso Me.Author.Substring(Me.Author.Length - 1, 1) = "著" Then Me.Author = Me.Author.Substring(0, Me.Author.Length - 1)
                    If Me.Author.Length >= 2 AndAlso Me.Author.Substring(Me.Author.Length - 2, 2) = "　作" Then Me.Author = Me.Author.Substring(0, Me.Author.Length - 2)
                    If Me.Author.Length >= 2 AndAlso Me.Author.Substring(Me.Author.Length - 2, 2) = " 作" Then Me.Author = Me.Author.Substring(0, Me.Author.Length - 2)
                    If Me.Author.Length >= 3 AndAlso Me.Author.Substring(0, 3) = "著者　" Then Me.Author = Me.Author.Substring(3)
                    If Me.Author.Length >= 3 AndAlso Me.Author.Substring(0, 3) = "著者 " Then Me.Author = Me.Author.Substring(3)
                    If Me.Author.Length >= 2 AndAlso Me.Author.Substring(0, 2) = "作　" Then Me.Author = Me.Author.Substring(2)
                    If Me.Author.Length >= 2 AndAlso Me.Author.Substring(0, 2) = "作 " Then Me.Author = Me.Author.Substring(2)
                    nameList.Remove(s)
                    Exit For
                End If
            Next
            ' Without a "／" line, the first candidate of at least three characters that carries
            ' one of those suffixes or prefixes becomes Author and is removed.
            If Not bSep Then
                For Each s0 As String In nameList
                    If s0.Length >= 3 Then
                        If s0.Substring(s0.Length - 1, 1) = "著" Then Me.Author = s0.Substring(0, s0.Length - 1)
                        If s0.Substring(s0.Length - 2, 2) = "　作" Then Me.Author = s0.Substring(0, s0.Length - 2)
                        If s0.Substring(s0.Length - 2, 2) = " 作" Then Me.Author = s0.Substring(0, s0.Length - 2)
                        If s0.Substring(0, 3) = "著者　" Then Me.Author = s0.Substring(3)
                        If s0.Substring(0, 3) = "著者 " Then Me.Author = s0.Substring(3)
                        If s0.Substring(0, 2) = "作　" Then Me.Author = s0.Substring(2)
                        If s0.Substring(0, 2) = "作 " Then Me.Author = s0.Substring(2)
                        If Me.Author = "" Then Continue For
                        bSep = True
                        nameList.Remove(s0)
                        Exit For
                    End If
                Next
            End If
            ' With three or more candidates left, the first one that looks like a publisher
            ' becomes Book if Book is still empty, and is removed.
            If nameList.Count >= 3 Then
                For Each s0 As String In nameList
                    If s0.Length >= 2 Then
                        If (s0.Contains("出版") Or s0.Contains("文庫") Or s0.Contains("書房") Or s0.Contains("新聞") Or s0.Contains("印刷") Or s0.Contains("書店") Or s0.Contains("書館") Or s0.Contains("書院")) Or s0.Substring(s0.Length - 1, 1) = "社" Then
                            If Me.Book = "" Then Me.Book = s0
                            nameList.Remove(s0)
                            Exit For
                        End If
                    End If
                Next
            End If
            ' One translator line is removed when an author was found or more than two candidates
            ' remain.
            If bSep Or nameList.Count > 2 Then
                For Each s0 As String In nameList
                    If s0.Length >= 2 Then
                        If s0.Substring(s0.Length - 1, 1) = "訳" Or s0.Substring(0, 1) = "訳" Or s0.Contains("翻訳") Or s0.Contains("和訳") Then
                            nameList.Remove(s0)
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Example: header lines "T" and "A" with no author markers give Title T and Author A.
            ' With an author already found, two candidates are joined as the title. With three or
            ' more and no author, the third becomes Author.
            Select Case nameList.Count
                Case 0
                Case 1
                    Me.Title = nameList(0)
                Case 2
                    If bSep Then
                        Me.Title = nameList(0) & " " & nameList(1)
                    Else
                        Me.Title = nameList(0)
                        Me.Author = nameList(1)
                    End If
                Case Else
                    If bSep Then
                        Me.Title = nameList(0) & " " & nameList(1)
                    Else
                        Me.Title = nameList(0) & " " & nameList(1)
                        Me.Author = nameList(2)
                    End If
            End Select
            ' Full-width spaces become half-width. Readings, annotations and "―" dashes are
            ' removed. Author also loses trailing Latin text through TrimEng.
            Me.Title = Me.Title.Replace("　", " ")
            Me.Author = Me.Author.Replace("　", " ")
            Me.Book = Me.Book.Replace("　", " ")
            Me.Title = Trim(TrimTag(TrimRubi(Me.Title)).Replace("―", ""))
            Me.Author = TrimEng(Trim(TrimTag(TrimRubi(Me.Author)).Replace("―", "")))
            Me.Book = Trim(TrimTag(TrimRubi(Me.Book)).Replace("―", ""))
            Console.WriteLine("　タイトル：" & Me.Title)
            Console.WriteLine("　著者：" & Me.Author)
            Console.WriteLine("　底本：" & Me.Book)
            ' A title-only read closes the reader and returns without building Lines.
            If bTitleOnly Then fn.Close() : fn.Dispose() : Return True
        End If

        Dim bDelete As Boolean = False
        ' Main pass from the start again. Each kept line goes through the accent table, then
        ' through ReadTextBuilder.
        fn.BaseStream.Seek(0, IO.SeekOrigin.Begin)
        Do Until fn.EndOfStream
            Application.DoEvents()
            If bCancel Then Exit Do

            rProgressBar.Maximum = fn.BaseStream.Length
            rProgressBar.Value = fn.BaseStream.Position
            Application.DoEvents()
            Dim s As String = fn.ReadLine()

            If s Is Nothing Then Exit Do

            If Me.bAozoraTag Then
                Dim bMemoAdd As Boolean = True
                ' The first all-hyphen line starts deletion, and every following line is skipped
                ' until the next all-hyphen line. That line ends deletion and clears bMemoDelete,
                ' so later dashed lines stay in the text.
                If Me.bMemoDelete Then
                    If bDelete Then
                        If Left(s, 1) = "-" And s.Replace("-", "") = "" Then
                            Me.bMemoDelete = False
                            bDelete = False
                            bMemoAdd = False
                        Else
                            bMemoAdd = False
                        End If
                    Else
                        If Left(s, 1) = "-" And s.Replace("-", "") = "" Then
                            bDelete = True
                            bMemoAdd = False
                        End If
                    End If
                End If
                If Not bMemoAdd Then Continue Do

                ' AccentTable.ChangeText rewrites each kept line before it is parsed.
                s = Me.AccentTable.ChangeText(s)
            End If

            ' The literal 0 is passed ByRef as a temporary, so each line is parsed from its first
            ' character.
            Me.Lines.Add(Me.ReadTextBuilder(Me, Nothing, s, 0))
        Loop
        rProgressBar.Value = 0
        Return True
    End Function

    ''' <summary>
    ''' Drops "｜" and everything between 《 and 》. For example, "｜東京《とうきょう》へ" becomes "東京へ".
    ''' </summary>
    Public Shared Function TrimRubi(ByVal txt As String) As String
        If txt = "" Then Return ""
        Dim s As String = ""
        Dim bMemo As Boolean = False
        For Each c As String In txt
            Select Case c
                Case "｜"
                Case "《"
                    bMemo = True
                Case "》"
                    bMemo = False
                Case Else
                    If Not bMemo Then s &= c
            End Select
        Next
        Return s
    End Function
    ''' <summary>
    ''' Drops everything from ［ to ］. For example, "題名［＃注記］" becomes "題名".
    ''' </summary>
    Public Shared Function TrimTag(ByVal txt As String) As String
        If txt = "" Then Return ""
        Dim s As String = ""
        Dim bMemo As Boolean = False
        For Each c As String In txt
            Select Case c
                Case "［"
                    bMemo = True
                Case "］"
                    bMemo = False
                Case Else
                    If Not bMemo Then s &= c
            End Select
        Next
        Return s
    End Function

    ''' <summary>
    ''' Text starting with a digit or a Latin character is kept whole. Otherwise trailing Latin
    ''' characters and spaces are stripped, so "漢字 ABC" becomes "漢字".
    ''' </summary>
    Public Shared Function TrimEng(ByVal txt As String) As String
        txt = Trim(txt)
        If txt = "" Then Return ""
        Dim m As cAChar.eCharMode = cAChar.IsCharMode(txt.Substring(0, 1))
        If m = cAChar.eCharMode.Numeric Then Return txt
        If m = cAChar.eCharMode.English Then Return txt
        Do Until txt = ""
            m = cAChar.IsCharMode(txt.Substring(txt.Length - 1, 1))
            If m = cAChar.eCharMode.English Or m = cAChar.eCharMode.Space Then
                txt = txt.Substring(0, txt.Length - 1)
            Else
                Exit Do
            End If
        Loop
        Return txt
    End Function

    ''' <summary>
    ''' Recursive descent over one source line that shares pos through ByRef. An opening bracket
    ''' starts a child node, which reads until any closing bracket and returns with pos just past
    ''' it. The parent then attaches the child at its current cell count.
    ''' </summary>
    Private Function ReadTextBuilder(ByRef root As CAozora, ByRef Parent As CAozora.cALine, ByRef line As String, ByRef pos As Integer, Optional ByVal append As String = "") As CAozora.cALine
        Dim aline As New CAozora.cALine(root, Parent)
        If Not append = "" Then aline.AddChar(append)
        Do While pos <= line.Length - 1
            Dim s As String = line.Substring(pos, 1)
            If Me.bAozoraTag Then
                Select Case s
                    ' The child is created with the opening bracket as its first cell, so its Text
                    ' and CalcTag see the full span.
                    Case "［", "《", "<"
                        pos += 1
                        Dim c As CAozora.cALine = Me.ReadTextBuilder(root, aline, line, pos, s)
                        aline.AddChild(c)
                    ' A closing bracket ends the current node without calling CalcTag. The
                    ' parent's CalcTag runs it later, after the parent has copied Root's block
                    ' state.
                    Case "］", "》", ">"
                        pos += 1
                        aline.AddChar(s)
                        Return aline
                    ' A "｜" becomes its own one-cell child, so SetRubi can find where an explicit
                    ' base begins.
                    Case "｜"
                        Dim c As New CAozora.cALine(root, aline)
                        pos += 1
                        c.AddChar(s)
                        aline.AddChild(c)
                    Case "／"
                        pos += 1
                        aline.AddChar(s)
                    Case Else
                        pos += 1
                        aline.AddChar(s)
                End Select
            Else
                pos += 1
                aline.AddChar(s)
            End If
        Loop

        ' Runs for a node that reached the end of the line. For a top-level line this interprets
        ' the whole tree, children first.
        If Me.bAozoraTag Then
            aline.CalcTag(Me.GaijiTable)
        End If

        Return aline
    End Function

    ''' <summary>
    ''' Loads an image either from the folder of OpenPath or from inside the archive at OpenPath.
    ''' Returns Nothing when the file cannot be opened, extracted or decoded. The image is copied
    ''' into a new Bitmap, so it does not depend on the stream that is closed here.
    ''' </summary>
    Public Shared Function GetFigure(ByRef rOwner As frmMain, ByVal ArcMode As Arc.eArcMode, ByVal OpenPath As String, ByVal PictureFile As String, ByVal ArcLen As Long, ByVal bZipKakko As Boolean) As Bitmap
        Dim fileImage As Bitmap = Nothing
        ' File mode joins the directory of OpenPath, passed through YenMark, with PictureFile.
        If ArcMode = Arc.eArcMode.File Then
            Dim fns As System.IO.FileStream = Nothing
            Try
                fns = New System.IO.FileStream(YenMark(System.IO.Path.GetDirectoryName(OpenPath)) & PictureFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Catch ex As Exception
                Return Nothing
            End Try
            fileImage = CopyImage(fns)
            fns.Close()
            fns.Dispose()
        Else
            ' Archive names are split at "\" into directory and file name for Arc.GetArchiveMem.
            ' An extraction or decode error gives Nothing.
            Dim arcFile As String = PictureFile.Replace("/", "\")
            Dim buff() As Byte = Nothing
            Try
                buff = Arc.GetArchiveMem(ArcMode, rOwner.Handle, OpenPath, System.IO.Path.GetDirectoryName(arcFile), System.IO.Path.GetFileName(arcFile), ArcLen, bZipKakko)
            Catch ex As Exception
            End Try
            If buff Is Nothing Then
                fileImage = Nothing
            Else
                Dim fs As New System.IO.MemoryStream(buff)
                fileImage = CopyImage(fs)
                fs.Close()
                fs.Dispose()
            End If
        End If
        Return fileImage
    End Function

    ''' <summary>
    ''' Decodes the stream into a new Bitmap that no longer needs the stream; Nothing when the data
    ''' is no image.
    ''' </summary>
    Private Shared Function CopyImage(ByVal st As System.IO.Stream) As Bitmap
        Try
            Using img As Image = System.Drawing.Image.FromStream(st)
                Return New Bitmap(img)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
