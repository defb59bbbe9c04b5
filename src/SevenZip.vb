''' <summary>
''' The library is resolved lazily, so a missing 7-ZIP32.DLL shows up only as an exception on the
''' first call to one of these functions.
''' </summary>
Public Class SevenZip
    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipGetVersion() As Short
    End Function

    ''' <summary>
    ''' The returned handle is then passed to the find and close functions, which take it as an
    ''' Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipOpenArchive(ByVal hwnd As IntPtr, ByVal szFileName As String, ByVal dwMode As UInteger) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipCloseArchive(ByVal harc As Integer) As Integer
    End Function

    ''' <summary>
    ''' FindFirst takes the wildcard in szWildName, and the following FindNext calls reuse the same
    ''' lpSubInfo reference to receive each entry's details.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipFindFirst(ByVal harc As Integer, ByVal szWildName As String, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipFindNext(ByVal harc As Integer, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZip(ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' dwSize limits how many bytes native code uses from the address of the byte passed by
    ''' reference in lpBuffer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipExtractMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.SevenZip32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function SevenZipCompressMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function
End Class
