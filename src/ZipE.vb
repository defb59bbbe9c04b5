Public Class ZipE
    <System.Runtime.InteropServices.DllImport(Arc.Zip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function ZipGetVersion() As Short
    End Function

    ''' <summary>
    ''' The archive is named by funame, and argv is passed by reference so native code reads the
    ''' caller's ZIPnames structure.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.Zip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function ZpArchive(ByVal hwnd As IntPtr, ByVal funame As String, ByRef argv As Arc.ZIPnames) As Integer
    End Function
End Class
