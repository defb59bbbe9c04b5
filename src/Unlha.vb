''' <summary>
''' These declarations mirror the other archiver classes, with the same signatures, bound to
''' UNLHA32.DLL.
''' </summary>
Public Class Unlha
    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaGetVersion() As Short
    End Function

    ''' <summary>
    ''' The handle opened here is what the find and close functions take, though they declare it as
    ''' Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaOpenArchive(ByVal hwnd As IntPtr, ByVal szFileName As String, ByVal dwMode As UInteger) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaCloseArchive(ByVal harc As Integer) As Integer
    End Function

    ''' <summary>
    ''' lpSubInfo travels by reference, so each call overwrites the caller's structure with the
    ''' current entry.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaFindFirst(ByVal harc As Integer, ByVal szWildName As String, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaFindNext(ByVal harc As Integer, ByRef lpSubInfo As Arc.INDIVIDUALINFO) As UShort
    End Function

    ''' <summary>
    ''' No EntryPoint is given because the member name matches the export name, so renaming this
    ''' member would break the binding.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function Unlha(ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' The address of the byte passed in lpBuffer is where the data goes, and dwSize sets how many
    ''' bytes are available from there.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaExtractMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport(Arc.UnLha32, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Shared Function UnlhaCompressMem(ByVal hWnd As IntPtr, ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInteger, _
        ByVal lpTime As UInteger, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInteger) As Integer
    End Function
End Class
