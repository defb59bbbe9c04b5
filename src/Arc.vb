Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text

''' <summary>
''' 書庫操作系
''' </summary>
''' <remarks></remarks>
Public Class Arc

#Region "定数"
    ''' <summary>
    ''' File names of the archiver libraries: one for each archive format that is read, plus two zip
    ''' compressor libraries.
    ''' </summary>
    Public Const UnLha32 As String = "UNLHA32.DLL"
    Public Const UnZip32 As String = "UNZIP32.DLL"
    Public Const Unrar32 As String = "UNRAR32.DLL"
    Public Const SevenZip32 As String = "7-ZIP32.DLL"
    Public Const Zip32J As String = "ZIP32J.DLL"
    Public Const Zip32 As String = "ZIP32.DLL"
    ''' <summary>
    ''' Sets the width of the marshalled name buffer: szFileName is FNAME_MAX32 + 1 = 513 characters
    ''' wide.
    ''' </summary>
    Public Const FNAME_MAX32 As UInt16 = 512
#End Region

#Region "列挙"
    ''' <summary>
    ''' Selects which library each dispatch method below calls. File has no Case in any Select, so
    ''' those functions fall through and return their type's default value. For example, OpenArchive
    ''' returns IntPtr.Zero, which GetArchiveList treats as an open failure.
    ''' </summary>
    Public Enum eArcMode
        File
        Lha
        Zip
        SevenZip
        Rar
    End Enum
#End Region

#Region "構造体"
    ''' <summary>
    ''' ファイル共通構造体 byte[]受取型
    ''' </summary>
    ''' <remarks></remarks>
    <StructLayout(LayoutKind.Sequential)>
    Structure INDIVIDUALINFO
        ''' <summary>
        ''' Fields are marshalled sequentially in declaration order, so this order and these sizes
        ''' define the byte layout the library writes into. Reordering or resizing any field shifts
        ''' every field after it. wRatio, wDate and wTime are 16-bit values.
        ''' </summary>
        Dim dwOriginalSize As UInt32
        Dim dwCompressedSize As UInt32
        Dim dwCRC As UInt32
        Dim uFlag As UInt32
        Dim uOSType As UInt32
        Dim wRatio As UInt16
        Dim wDate As UInt16
        Dim wTime As UInt16
        ''' <summary>
        ''' ByValTStr gives an inline fixed-width character array that the marshaler copies into a
        ''' String, so the whole name sits inside the structure rather than behind a pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=FNAME_MAX32 + 1)>
        Dim szFileName As String
        ''' <summary>
        ''' Occupies the three characters between the name and the attribute text, so szAttribute
        ''' and szMode start at fixed offsets after the name buffer.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=3)>
        Dim dummy1 As String
        ''' <summary>
        ''' szAttribute and szMode are each an 8-character inline buffer, converted to String in the
        ''' same way as the name.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=8)>
        Dim szAttribute As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=8)>
        Dim szMode As String
    End Structure

    ''' <summary>
    ''' ファイル共通構造体 その2 配列格納
    ''' </summary>
    ''' <remarks></remarks>
    <StructLayout(LayoutKind.Sequential)> _
Structure ZIPnames
        ''' <summary>
        ''' Holds names as a managed string array rather than an inline buffer, so unlike
        ''' INDIVIDUALINFO its contents are not part of a fixed-size record.
        ''' </summary>
        Dim zFiles() As String
    End Structure
#End Region

#Region "API宣言"
    ''' <summary>
    ''' 短い形式のパス名を取得する
    ''' </summary>
    ''' <param name="lpszLongPath"></param>
    ''' <param name="lpszShortPath"></param>
    ''' <param name="cchBuffer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function GetShortPathName( _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszLongPath As String, _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszShortPath As StringBuilder, _
        ByVal cchBuffer As Integer) As Int32
    End Function
#End Region

#Region "ライブラリバージョン取得"
    ''' <summary>
    ''' ライブラリバージョン取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetVersion(ByVal ArcMode As eArcMode) As Short
        ' Returns the selected library's version number. For File no Case matches and the Short
        ' default 0 is returned.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaGetVersion
            Case eArcMode.Zip
                Return Unzip.UnZipGetVersion
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipGetVersion
            Case eArcMode.Rar
                Return Unrar.UnrarGetVersion
        End Select
    End Function
#End Region

#Region "ファイル一覧取得 構造体版"
    ''' <summary>
    ''' ファイル一覧取得
    ''' </summary>
    ''' <param name="arcMode">書庫種別</param>
    ''' <param name="hWnd">使用しない 指定しない</param>
    ''' <param name="arcFile">書庫名</param>
    ''' <returns>INDIVIDUALINFOの一覧</returns>
    ''' <remarks></remarks>
    Public Shared Function GetArchiveList( _
        ByVal arcMode As eArcMode, ByVal hWnd As IntPtr, ByVal arcFile As String) As Object
        ' Collects each found record. Assigning an INDIVIDUALINFO to the ArrayList boxes a copy of
        ' the structure. The return type is Object because the failure paths return a message
        ' String instead of this list, so callers must check the returned type.
        Dim ret As New ArrayList

        Dim hArchive As Integer
        Try
            ' Opens with mode 0. The handle is narrowed with CInt because CloseArchive, FindFirst
            ' and FindNext take an Int32 handle. Any exception during the open is turned into a
            ' message string rather than rethrown.
            hArchive = CInt(OpenArchive(arcMode, hWnd, arcFile, 0))
        Catch ex As Exception
            Return "DLLの呼び出しに失敗しました。" & vbCrLf & ex.ToString
        End Try

        ' A zero handle means the library could not open the archive. The message names only the
        ' file, not its folder.
        If hArchive = 0 Then
            Return Path.GetFileName(arcFile) & "をオープンできませんでした。"
        End If

        ' The "*.*" pattern asks for every entry. A fresh structure is passed to each call so no
        ' field from the previous record carries over. The loop stops at the first non-zero
        ' return. For example, with three entries the calls return 0, 0, 0, then non-zero, so
        ' three records are added. If FindFirst fails straight away, the list stays empty.
        Dim ind As New INDIVIDUALINFO
        If FindFirst(arcMode, hArchive, "*.*", ind) = 0 Then
            Do
                ret.Add(ind)
                ind = New INDIVIDUALINFO
            Loop While FindNext(arcMode, hArchive, ind) = 0
        End If
        ' Runs for both empty and non-empty archives. Its return code is not checked.
        CloseArchive(arcMode, hArchive)

        Return ret

    End Function
#End Region


#Region "バイナリとして1ファイル取り出し 構造体版"
    ''' <summary>
    ''' バイナリとして1ファイル取り出し
    ''' </summary>
    ''' <param name="rArcMode">書庫形式指定</param>
    ''' <param name="hWnd">使用しない 指定しない</param>
    ''' <param name="ArchiveFile">書庫名</param>
    ''' <param name="path">圧縮ファイルないのパス</param>
    ''' <param name="file">圧縮ファイル内のファイル名</param>
    ''' <param name="len">サイズ 必ず指定</param>
    ''' <returns>ファイル内容</returns>
    ''' <remarks>呼び出し元で削除してください 内容が空の場合はNothingが返ります</remarks>
    Public Shared Function GetArchiveMem(
       ByVal rArcMode As eArcMode, ByVal hWnd As IntPtr, _
       ByVal ArchiveFile As String, ByVal path As String, _
       ByVal file As String, ByVal len As Long, _
       ByVal bZipKakko As Boolean) As Byte()
        ' len must be the entry's uncompressed size. When it is 0 the function returns Nothing
        ' before touching the archive, which is the empty-content case in the remarks.
        If len = 0 Then Return Nothing
        Try
            ' Replaces the archive path with its short form. GetShortPath throws when the API call
            ' fails, and the empty Catch then keeps the original long path.
            ArchiveFile = GetShortPath(ArchiveFile)
        Catch ex As Exception
        End Try
        ' The buffer holds exactly len bytes, indexes 0 to len - 1. For example, len = 1200 gives
        ' a 1200-byte array. This is the size handed to the library and the size of the array
        ' returned.
        Dim buff(len - 1) As Byte
        Dim szCmdLine As String = ""
        ' Rar and 7-Zip go through a temporary folder on disk. Lha and Zip extract straight into
        ' the buffer in the Else branch.
        If rArcMode = eArcMode.Rar Or rArcMode = eArcMode.SevenZip Then
            'rarとか7-zipは/pオプションがないのでテンプフォルダを作るしかない
            Dim tmp As String = YenMark(GetAppPath()) & "tmp"
            ' Dir returns an empty string when the folder does not exist, and only then is it
            ' created.
            If Dir(tmp, FileAttribute.Directory) = "" Then MkDir(tmp) 'なかったら

            tmp &= "\"
            ' outFile is the entry's relative path inside the archive. It is also where the
            ' extracted copy lands under tmp. IIf evaluates both of its arguments, so
            ' YenMark(path) runs even when path is empty.
            Dim outFile As String = IIf(path = "", file, YenMark(path) & file) 'あらかじめファイル名だけもらうようにしたんで
            ' Refuses entry names that resolve outside tmp. For example, "..\a.txt" resolves to
            ' the application folder, fails the prefix check, and returns Nothing before anything
            ' is extracted or deleted.
            If Not IsUnderFolder(tmp, tmp & outFile) Then Return Nothing
            ' Removes any leftover copy so the read below can only see the file produced by this
            ' extraction.
            If Dir(tmp & outFile, FileAttribute.Normal) <> "" Then Kill(tmp & outFile) 'あったら消す
            If rArcMode = eArcMode.Lha Then
                szCmdLine = "x -n """ & ArchiveFile & """ """ _
                    & tmp & """ """ & outFile & """"
            ElseIf rArcMode = eArcMode.Zip Then
                szCmdLine = "-x --i """ & ArchiveFile & """ """ _
                    & tmp & """ """ & outFile & """"
            ElseIf rArcMode = eArcMode.SevenZip Then
                ' 7-Zip command: x, then the archive, the output folder and the entry name, each
                ' in double quotes so that spaces in paths survive.
                szCmdLine = "x -hide """ & ArchiveFile & """ """ _
                    & tmp & """ """ & outFile & """"
            ElseIf rArcMode = eArcMode.Rar Then
                ' Rar command with the same quoted archive, folder and entry arguments as the
                ' 7-Zip case.
                szCmdLine = "-x -q """ & ArchiveFile & """ """ _
                    & tmp & """ """ & outFile & """"
            End If
            ' Runs the command through the library. No output text is requested, so szOutput is
            ' Nothing and its size is 0.
            Dim rv As Integer = Melt(rArcMode, hWnd, szCmdLine, Nothing, 0)
            ' A return of 0 means success. Any other code returns Nothing without reading
            ' anything.
            If rv = 0 Then
                'つつがなく解答出来た場合
                Try
                    Dim fs As New FileStream(tmp & outFile, FileMode.Open, FileAccess.Read)
                    ' Reads at most len bytes into the preallocated buffer. A shorter file leaves
                    ' the remaining bytes as zero.
                    fs.Read(buff, 0, len)
                    fs.Close()
                    fs.Dispose()

                    ' The extracted copy is deleted only after a successful read. Any exception in
                    ' this block returns Nothing.
                    Kill(tmp & outFile)
                    Return buff
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
        Else
            'lhaとzipは/pオプション付き
            If rArcMode = eArcMode.Lha Then
                If path = "" Then
                    ' Lha command: -n, then the quoted archive and the entry. A folder and file
                    ' name are joined with "/". For example, path "text" and file "a.txt" give
                    ' "text/a.txt".
                    szCmdLine = "-n """ & ArchiveFile & """ """ & file & """"
                Else
                    szCmdLine = "-n """ & ArchiveFile & """ """ _
                    & path & "/" & file & """"
                End If

            ElseIf rArcMode = eArcMode.Zip Then
                ' When bZipKakko is set, every [ and ] in both file and path is replaced with ?.
                ' For example, "vol[1].txt" becomes "vol?1?.txt", and that pattern is passed to
                ' the library instead of the literal name.
                If bZipKakko = True Then
                    '括弧あったらはずす
                    file = file.Replace("[", "?")
                    file = file.Replace("]", "?")
                    path = path.Replace("[", "?")
                    path = path.Replace("]", "?")
                End If

                If path = "" Then
                    ' Zip command: --i, then the quoted archive and entry, joined with "/" just as
                    ' in the Lha case.
                    szCmdLine = "--i """ & ArchiveFile & """ """ & file & """"
                Else
                    szCmdLine = "--i """ & ArchiveFile & """ """ _
                    & path & "/" & file & """"
                End If
            End If
            ' buff(0) is passed ByRef, so the library receives the address of the first array
            ' element together with buff.Length. It can write the whole entry into the array
            ' without a copy. A return of 0 yields the filled buffer; any other code yields
            ' Nothing.
            Dim rv As Integer = ExtractMem(rArcMode, hWnd, szCmdLine, buff(0), buff.Length, 0, 0, 0)
            If rv = 0 Then
                'つつがなく解答出来た場合
                Return buff
            Else
                Return Nothing
            End If
        End If

    End Function
#End Region

#Region "書庫操作用関数"
    ''' <summary>
    ''' アーカイブを開く
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hwnd">使用しない 指定しない</param>
    ''' <param name="szFileName">書庫名</param>
    ''' <param name="dwMode">使用しない 指定しない</param>
    ''' <returns>書庫ハンドル</returns>
    ''' <remarks></remarks>
    Public Shared Function OpenArchive(ByVal ArcMode As eArcMode, ByVal hwnd As IntPtr, ByVal szFileName As String, ByVal dwMode As UInteger) As IntPtr
        ' Forwards the archive name and mode to the selected library and returns its handle
        ' unchanged.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaOpenArchive(hwnd, szFileName, dwMode)
            Case eArcMode.Zip
                Return Unzip.UnZipOpenArchive(hwnd, szFileName, dwMode)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipOpenArchive(hwnd, szFileName, dwMode)
            Case eArcMode.Rar
                Return Unrar.UnrarOpenArchive(hwnd, szFileName, dwMode)
        End Select
    End Function

    ''' <summary>
    ''' アーカイブを閉じる
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="harc">書庫ハンドル</param>
    ''' <returns>0なら正常</returns>
    ''' <remarks></remarks>
    Public Shared Function CloseArchive(ByVal ArcMode As eArcMode, ByVal harc As Int32) As Int32
        ' Takes the same Int32 handle that GetArchiveList produced with CInt. Returns the
        ' library's code, where 0 means success.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaCloseArchive(harc)
            Case eArcMode.Zip
                Return Unzip.UnZipCloseArchive(harc)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipCloseArchive(harc)
            Case eArcMode.Rar
                Return Unrar.UnrarCloseArchive(harc)
        End Select
    End Function
#End Region

#Region "ファイル検索用関数"
    ''' <summary>
    ''' 書庫内のファイルを検索する
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="harc">書庫ハンドル</param>
    ''' <param name="szWildName">検索するファイル名</param>
    ''' <param name="lpSubInfo">構造体にファイル情報を格納するINDIVIDUALINFO型構造体</param>
    ''' <returns>0なら見つかった あとはだめ</returns>
    ''' <remarks></remarks>
    Public Shared Function FindFirst(ByVal ArcMode As eArcMode, ByVal harc As Int32, ByVal szWildName As String, ByRef lpSubInfo As INDIVIDUALINFO) As UInt16
        ' Starts a search on the handle. The library fills lpSubInfo through ByRef with the first
        ' entry that matches szWildName, and a return of 0 means an entry was found.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaFindFirst(harc, szWildName, lpSubInfo)
            Case eArcMode.Zip
                Return Unzip.UnZipFindFirst(harc, szWildName, lpSubInfo)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipFindFirst(harc, szWildName, lpSubInfo)
            Case eArcMode.Rar
                Return Unrar.UnrarFindFirst(harc, szWildName, lpSubInfo)
        End Select
    End Function

    ''' <summary>
    ''' 書庫内の次のファイルを検索する
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="harc">書庫ハンドル</param>
    ''' <param name="lpSubInfo">構造体にファイル情報を格納するINDIVIDUALINFO型構造体</param>
    ''' <returns>0なら見つかった あとはだめ</returns>
    ''' <remarks></remarks>
    Public Shared Function FindNext(ByVal ArcMode As eArcMode, ByVal harc As Int32, ByRef lpSubInfo As INDIVIDUALINFO) As UInt16
        ' Takes only the handle and the structure, so the search position lives with the handle.
        ' FindFirst must run on the same handle first, and each call fills lpSubInfo with the next
        ' entry.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaFindNext(harc, lpSubInfo)
            Case eArcMode.Zip
                Return Unzip.UnZipFindNext(harc, lpSubInfo)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipFindNext(harc, lpSubInfo)
            Case eArcMode.Rar
                Return Unrar.UnrarFindNext(harc, lpSubInfo)
        End Select
    End Function
#End Region

#Region "書庫からのファイル取得関数"
    ''' <summary>
    ''' ファイルの読み込み
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hWnd">使用しない 指定しない</param>
    ''' <param name="szCmdLine">コマンドラインスイッチ</param>
    ''' <param name="lpBuffer">書庫から取得するファイルが格納されるbyteへのポインタ</param>
    ''' <param name="dwSize">データサイズ</param>
    ''' <param name="lpTime">タイムスタンプ 使用しない 指定しない</param>
    ''' <param name="lpwAttr">属性指定 使用しない 指定しない</param>
    ''' <param name="lpdwWriteSize">書き込みサイズ 使用しない 指定しない</param>
    ''' <returns>0なら成功</returns>
    ''' <remarks></remarks>
    Public Shared Function ExtractMem(
ByVal ArcMode As eArcMode, ByVal hWnd As IntPtr,
ByVal szCmdLine As String, ByRef lpBuffer As Byte, ByVal dwSize As UInt32, ByVal lpTime As UInt32, ByVal lpwAttr As UInt16, ByVal lpdwWriteSize As UInt32) As Int32
        ' lpBuffer is ByRef Byte so that callers can pass the first element of an array. The
        ' library then writes up to dwSize bytes from that address, so dwSize must not exceed the
        ' bytes left in the array from that element.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaExtractMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.Zip
                Return Unzip.UnZipExtractMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipExtractMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.Rar
                Return Unrar.UnrarExtractMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
        End Select
    End Function
#End Region

#Region "書庫へのファイル格納"
    ''' <summary>
    ''' ファイルの書き込み
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hWnd">使用しない 指定しない</param>
    ''' <param name="szCmdLine">コマンドラインスイッチ</param>
    ''' <param name="lpBuffer">書庫へ書き込むファイルに相当するbyteへのポインタ</param>
    ''' <param name="dwSize">データサイズ</param>
    ''' <param name="lpTime">タイムスタンプ</param>
    ''' <param name="lpwAttr">属性指定</param>
    ''' <param name="lpdwWriteSize">書き込みサイズ 使用しない 指定しない</param>
    ''' <returns>0なら成功</returns>
    ''' <remarks></remarks>
    Public Shared Function CompressMem(
ByVal ArcMode As eArcMode,
ByVal hWnd As System.IntPtr,
ByVal szCmdLine As String,
ByRef lpBuffer As Byte,
ByVal dwSize As UInt32,
ByVal lpTime As UInt32,
ByVal lpwAttr As UInt16,
ByVal lpdwWriteSize As UInt32 _
) As Int32
        ' Uses the same pointer convention as ExtractMem, but the bytes from lpBuffer onward are
        ' read as the data to store. The Zip case calls UnzipCompressMem from the Unzip wrapper.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.UnlhaCompressMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.Zip
                Return Unzip.UnzipCompressMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZipCompressMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
            Case eArcMode.Rar
                Return Unrar.UnrarCompressMem(hWnd, szCmdLine, lpBuffer, dwSize, lpTime, lpwAttr, lpdwWriteSize)
        End Select
    End Function
#End Region

#Region "関数 解凍版"

    ''' <summary>
    ''' 解凍用関数
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hwnd">使用しない 指定しない</param>
    ''' <param name="szCmdLine">コマンドラインオプション</param>
    ''' <param name="szOutput">使用しない</param>
    ''' <param name="dwSize">使用しない</param>
    ''' <returns>0なら成功 </returns>
    ''' <remarks></remarks>
    Public Shared Function Melt(ByVal ArcMode As eArcMode, ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Int32) As Int32
        ' Hands the command line to the selected library and returns its code unchanged. For File
        ' no Case matches and 0 is returned.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.Unlha(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Zip
                Return Unzip.UnZip(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZip(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Rar
                Return Unrar.Unrar(hwnd, szCmdLine, szOutput, dwSize)
        End Select
    End Function
#End Region

#Region "関数 圧縮版"
    ''' <summary>
    ''' 圧縮用関数
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hwnd">使用しない 指定しない</param>
    ''' <param name="szCmdLine">コマンドラインオプション</param>
    ''' <param name="szOutput">使用しない</param>
    ''' <param name="dwSize">使用しない</param>
    ''' <returns>0なら成功</returns>
    ''' <remarks></remarks>
    Public Shared Function Compress(ByVal ArcMode As eArcMode, ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Int32) As Int32
        ' Differs from Melt only for Zip, which goes to ZipJ.Zip. For Lha, 7-Zip and Rar the calls
        ' are identical to Melt, so the command string alone decides what those libraries do.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.Unlha(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Zip
                Return ZipJ.Zip(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZip(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Rar
                Return Unrar.Unrar(hwnd, szCmdLine, szOutput, dwSize)
        End Select
    End Function

    ''' <summary>
    ''' 圧縮用関数 DLL直呼び出し版
    ''' </summary>
    ''' <param name="ArcMode">書庫形式指定</param>
    ''' <param name="hwnd">使用しない 指定しない</param>
    ''' <param name="szCmdLine">コマンドラインオプション</param>
    ''' <param name="szOutput">使用しない</param>
    ''' <param name="dwSize">使用しない</param>
    ''' <returns>0なら成功</returns>
    ''' <remarks></remarks>
    Public Shared Function CompressEX(ByVal ArcMode As eArcMode, ByVal hwnd As IntPtr, ByVal szCmdLine As String, ByVal szOutput As System.Text.StringBuilder, ByVal dwSize As Int32) As Int32
        ' For Zip the command goes to ZipE.ZpArchive with Nothing as the third argument, so
        ' szOutput and dwSize are not passed in that case. The other formats match Compress.
        Select Case ArcMode
            Case eArcMode.Lha
                Return Unlha.Unlha(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Zip
                Return ZipE.ZpArchive(hwnd, szCmdLine, Nothing)
            Case eArcMode.SevenZip
                Return SevenZip.SevenZip(hwnd, szCmdLine, szOutput, dwSize)
            Case eArcMode.Rar
                Return Unrar.Unrar(hwnd, szCmdLine, szOutput, dwSize)
        End Select
    End Function

#End Region

    ''' <summary>
    ''' targetがbaseDirのフォルダの下にあるかを返す
    ''' </summary>
    ''' <param name="baseDir"></param>
    ''' <param name="target"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsUnderFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        ' Expands both paths with GetFullPath, which resolves "." and "..". A trailing separator
        ' is added to the base so that "C:\app\tmp2\x" is not accepted as being under
        ' "C:\app\tmp". The comparison ignores case. The length test rejects the base folder
        ' itself. A path that GetFullPath cannot parse throws, and the function then returns
        ' False.
        Try
            Dim baseFull As String = System.IO.Path.GetFullPath(baseDir)
            If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                baseFull &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim targetFull As String = System.IO.Path.GetFullPath(target)
            Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) _
                AndAlso targetFull.Length > baseFull.Length
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the API for the short form into a 1023-character buffer. A return of 0 means failure
    ''' and raises an exception; GetArchiveMem catches it and keeps the long path.
    ''' </summary>
    Public Shared Function GetShortPath(ByVal path As String) As String
        Dim sb As New StringBuilder(1023)
        If GetShortPathName(path, sb, sb.Capacity) = 0 Then
            Throw New Exception("短いファイル名の取得に失敗しました。")
        Else
            Return sb.ToString
        End If
    End Function
End Class
