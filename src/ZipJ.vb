Public Class ZipJ
    <System.Runtime.InteropServices.DllImport(Arc.Zip32J, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function ZipGetVersion() As Short
    End Function

    ''' <summary>
    ''' The ZIP archive is created by running the command text in szCmdLine. The library writes its
    ''' output text into szOutput, and dwSize is the capacity passed for it.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.Zip32J, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function Zip(ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Integer) As Integer
    End Function
End Class
