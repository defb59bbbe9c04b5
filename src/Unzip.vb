''' <summary>
''' Every string in these declarations is marshaled as ANSI, so file names or commands with
''' characters outside the system code page cannot reach UNZIP32.DLL unchanged.
''' </summary>
Public Class Unzip
    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipGetVersion() As Short
    End Function

    ''' <summary>
    ''' Gives back the handle that the find and close functions expect, which they declare as
    ''' Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipOpenArchive(ByVal hwnd As IntPtr, ByVal szFileName As String, ByVal dwMode As UInteger) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipCloseArchive(ByVal harc As Integer) As Integer
    End Function

    ''' <summary>
    ''' The INDIVIDUALINFO argument is a reference, so native code writes the entry details straight
    ''' into the caller's structure.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipFindFirst(ByVal harc As Integer, ByVal szWildName As String, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipFindNext(ByVal harc As Integer, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    ''' <summary>
    ''' Runs the command text in szCmdLine. The library writes its output text into szOutput, and
    ''' dwSize is the capacity given for it.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZip(ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' The buffer goes as the address of a single byte, and dwSize bounds how far past it native
    ''' code may read or write.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnZipExtractMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnzipCompressMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function
End Class
