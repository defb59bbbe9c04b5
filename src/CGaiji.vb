Option Explicit On

''' <summary>
''' 外字表 gaiji.iniの「説明=文字」の一覧
''' </summary>
''' <remarks>キーはCalcTagが渡す説明そのまま(「」付き、最初の、まで)</remarks>
Public Class CGaiji
    ''' <summary>
    ''' Entries are only added or overwritten, never cleared, so loading twice merges the files and
    ''' a later duplicate key wins.
    ''' </summary>
    Public Table As New Dictionary(Of String, String)

    ''' <summary>
    ''' key=valueの行を読み込む 読めなかった場合はFalse
    ''' </summary>
    Public Function LoadINI(ByVal filename As String) As Boolean
        Try
            For Each lin As String In System.IO.File.ReadAllLines(filename, System.Text.Encoding.UTF8)
                Dim i As Integer = lin.IndexOf("=")
                ' The split is at the first "=", so a value may itself hold "="; lines with no
                ' "=", or starting with one, are skipped.
                If i > 0 Then Table(lin.Substring(0, i)) = lin.Substring(i + 1)
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
