Option Explicit On

''' <summary>
''' 情報ファイル(.dat)の内容 CAozoraCard.GetInfoが埋める
''' </summary>
Public Class CDocInfo
    ''' <summary>
    ''' Every field starts as an empty string, not Nothing, so a field that was never filled still
    ''' reads as text.
    ''' </summary>
    Public Author As String = ""
    Public AuthorReading As String = ""
    Public Title As String = ""
    Public TitleReading As String = ""
    Public Publisher As String = ""
    Public Label As String = ""
    Public FreeText As String = ""
End Class
