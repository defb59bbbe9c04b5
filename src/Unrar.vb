''' <summary>
''' Each shared function here only declares an export of UNRAR32.DLL, so the library is loaded at
''' the first call, and a missing DLL or entry point raises an exception at that call rather than at
''' startup.
''' </summary>
Public Class Unrar
    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarGetVersion() As Short
    End Function

    ''' <summary>
    ''' The handle returned here is what the find and close functions below take, although they
    ''' declare it as an Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarOpenArchive(ByVal hwnd As IntPtr, ByVal szFileName As String, ByVal dwMode As UInteger) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarCloseArchive(ByVal harc As Integer) As Integer
    End Function

    ''' <summary>
    ''' lpSubInfo is passed by reference, so the structure the caller supplies is filled in place
    ''' and should be read after the call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarFindFirst(ByVal harc As Integer, ByVal szWildName As String, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarFindNext(ByVal harc As Integer, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function Unrar(ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Passing lpBuffer by reference hands native code the address of the byte given, and dwSize
    ''' states how many bytes it may use from there.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarExtractMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.Unrar32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnrarCompressMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function
End Class
