Option Explicit On

''' <summary>
''' アクセント表 accent.iniの「記法=文字」の一覧
''' </summary>
''' <remarks>〔…〕の中の記法を文字に置き換える</remarks>
Public Class CAccent
    Inherits CGaiji

    ''' <summary>
    ''' 〔…〕の中に記法が一つでもあれば、長い記法から順に置き換えて〔〕を外す
    ''' </summary>
    Public Function ChangeText(ByVal txt As String) As String
        ' A null input gives an empty string rather than an exception.
        If txt Is Nothing Then Return ""
        Dim keys As New List(Of String)(Table.Keys)
        ' Keys are ordered longest first so that Find below takes the longest key that matches at
        ' a position; with keys "e" and "e'", "e'" is tried first.
        keys.Sort(Function(a, b) b.Length.CompareTo(a.Length))
        Dim ret As New System.Text.StringBuilder
        Dim pos As Integer = 0
        Do
            Dim s As Integer = txt.IndexOf("〔", pos)
            Dim e As Integer = If(s < 0, -1, txt.IndexOf("〕", s + 1))
            ' With no 〔 left, or with a 〔 that is never closed, the rest of the text is copied
            ' unchanged.
            If e < 0 Then ret.Append(txt.Substring(pos)) : Exit Do
            Dim span As String = txt.Substring(s + 1, e - s - 1)
            ret.Append(txt.Substring(pos, s - pos))
            ' When no key occurs anywhere in the span, it keeps its brackets, so 〔xyz〕 passes
            ' through as it was.
            If keys.Exists(Function(k) span.Contains(k)) Then
                Dim sb As New System.Text.StringBuilder
                Dim i As Integer = 0
                While i < span.Length
                    Dim hit As String = keys.Find(Function(k) String.CompareOrdinal(span, i, k, 0, k.Length) = 0)
                    If hit Is Nothing Then
                        sb.Append(span(i)) : i += 1
                    Else
                        sb.Append(Table(hit)) : i += hit.Length
                    End If
                End While
                ret.Append(sb.ToString)
            Else
                ret.Append("〔" & span & "〕")
            End If
            pos = e + 1
        Loop
        Return ret.ToString
    End Function
End Class
