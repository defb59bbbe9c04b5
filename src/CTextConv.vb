Imports System.Runtime.InteropServices
''' <summary>
''' All members are Shared and no field holds state between calls, so the helpers can be called in
''' any order. Only Kanji2Hira, Kanji2Yomi and Kanji2Roma need a window handle, and that window's
''' input context supplies the readings.
''' </summary>
Public Class CTextConv
    ''' <summary>
    ''' Library names used by the DllImport declarations below. The declarations use the default
    ''' ANSI character set, which is why Kanji2Hira decodes the returned buffer with
    ''' Encoding.Default.
    ''' </summary>
    Public Const Imm32 = "Imm32.DLL"
    Public Const User32 = "User32.DLL"
    ''' <summary>
    ''' Passed as uFlag to ImmGetConversionList to request reverse conversion, so the IME returns
    ''' readings for the given text instead of conversion candidates.
    ''' </summary>
    Public Const GCL_REVERSECONVERSION = 2

    ''' <summary>
    ''' Returns the input context of the window. Kanji2Hira treats IntPtr.Zero as no IME available
    ''' and gives back the text unchanged.
    ''' </summary>
    <DllImport(Imm32)> Public Shared Function ImmGetContext(ByVal hwnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Called with 0 to get the layout of the calling thread, which selects the IME that
    ''' ImmGetConversionList asks.
    ''' </summary>
    <DllImport(User32)> Public Shared Function GetKeyboardLayout(ByVal idThread As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Kanji2Hira calls this twice, or once when the size is 0. The first call passes a zero buffer
    ''' and length to learn the needed size in bytes. The second passes a buffer of that size to
    ''' receive a CANDIDATELIST header followed by the candidate strings.
    ''' </summary>
    <DllImport(Imm32)> Public Shared Function ImmGetConversionList( _
                               ByVal hKL As IntPtr, ByVal hIMC As IntPtr, ByVal lpSrc As String, _
                               ByVal lpDst As IntPtr, ByVal dwBufLen As Integer, ByVal uFlag As Integer) As Integer
    End Function
    ''' <summary>
    ''' Pairs with ImmGetContext; Kanji2Hira calls it after the candidate buffer has been read, or at
    ''' once when the size query gives 0.
    ''' </summary>
    <DllImport(Imm32)> Public Shared Function ImmReleaseContext(ByVal hWnd As IntPtr, ByVal hIMC As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the IME reading of AText, or AText itself when it is empty, the window has no
    ''' input context or the IME has no reading for it. Only the first candidate survives: the
    ''' decoded text runs from the first candidate onward, and TrimNullChar cuts it at the first
    ''' null, which ends that candidate.
    ''' Kanji2Yomi calls this only for full-width runs and catches any exception, leaving the run as
    ''' it was.
    ''' </summary>
    Public Shared Function Kanji2Hira(ByVal hWnd As IntPtr, ByVal AText As String) As String
        If AText.Length = 0 Then
            Return AText
        End If

        Dim hContext As IntPtr
        Dim pCL As IntPtr
        Dim iBufLen As Integer

        hContext = CTextConv.ImmGetContext(hWnd)
        If hContext = IntPtr.Zero Then
            Return AText
        End If
        Dim hKL As IntPtr = CTextConv.GetKeyboardLayout(0)
        Dim cdl As CTextConv.CANDIDATELIST = New CTextConv.CANDIDATELIST
        ' The size query must come first so AllocHGlobal gets the byte count the IME needs. The
        ' same hKL, context and flag are passed in both calls, so the second call fills exactly
        ' what the first measured.
        iBufLen = ImmGetConversionList(hKL, hContext, AText, IntPtr.Zero, 0, CTextConv.GCL_REVERSECONVERSION)
        ' Size 0 means the IME has no reading for the text, which is then given back unchanged.
        If iBufLen = 0 Then
            ImmReleaseContext(hWnd, hContext)
            Return AText
        End If
        pCL = System.Runtime.InteropServices.Marshal.AllocHGlobal(iBufLen)
        CTextConv.ImmGetConversionList(hKL, hContext, AText, pCL, iBufLen, CTextConv.GCL_REVERSECONVERSION)
        'Marshal
        System.Runtime.InteropServices.Marshal.PtrToStructure(pCL, cdl)
        ' cdl already holds the header fields read by PtrToStructure. The raw bytes are copied
        ' into a managed array before FreeHGlobal on the next lines, because pCL must not be read
        ' after it is freed.
        Dim stb() As Byte = New Byte(iBufLen) {}
        System.Runtime.InteropServices.Marshal.Copy(pCL, stb, 0, iBufLen)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(pCL)
        ' dwOffset is the byte offset from the start of the buffer to the first candidate string,
        ' so decoding starts there and skips the header.
        Dim iStart As Integer = cdl.dwOffset
        ' Encoding.Default is the system ANSI code page, matching the ANSI strings returned
        ' through this declaration. The decoded text may still contain nulls, which TrimNullChar
        ' removes together with everything after the first one.
        Dim sRet As String = System.Text.Encoding.Default.GetString(stb, iStart, stb.Length - iStart - 3)
        ' The context is released only after the last use of hContext.
        ImmReleaseContext(hWnd, hContext)
        Return CTextConv.TrimNullChar(sRet)
    End Function

    ''' <summary>
    ''' Cuts a string at its first null character. InStr is 1-based, so for "ab" &amp; vbNullChar
    ''' &amp; "cd" iPos is 3 and Left keeps 2 characters, giving "ab". A string with no null comes
    ''' back unchanged.
    ''' </summary>
    Public Shared Function TrimNullChar(ByVal AText As String) As String
        Dim iPos As Integer = InStr(AText, vbNullChar)
        If iPos = 0 Then
            Return AText
        End If
        Return Left(AText, iPos - 1)
    End Function

    ''' <summary>
    ''' Removes bracketed notes from AText. When bVol is True, it keeps, with their original
    ''' brackets, the notes whose content is numeric or one of 上, 中, 下, 天, 地 after 巻 is removed and
    ''' the rest trimmed. Example with bVol True: "本 (3巻) [注]" keeps "本 ", re-emits "(3巻)" because
    ''' "3" is numeric, keeps the space, drops "[注]", and the final Trim gives "本 (3巻)". Null or
    ''' empty input gives "".
    ''' </summary>
    Public Shared Function TrimKakko(ByVal AText As String, ByVal bVol As Boolean) As String
        If AText Is Nothing OrElse AText.Length = 0 Then
            Return ""
        End If

        Dim Ret As String = ""
        Dim bIn As Boolean = False
        Dim str As String
        Dim str2 As String
        Dim sKakkoS As String = ""
        Dim sKakkoE As String = ""
        Dim sKakkoVol As String = ""

        ' Brackets are not nested: any opening bracket, even inside another, replaces the
        ' remembered opener, and the first closing bracket ends the run. Opening and closing
        ' brackets of different kinds may pair, so "(3]" is handled like "(3)" and kept with those
        ' two characters.
        For Each str2 In AText
            Select Case str2
                Case "(", "[", "{", "［", "｛", "（", "〔", "〈", "《", "【", "＜", "≪"
                    bIn = True
                    sKakkoS = str2
                Case ")", "]", "}", "］", "｝", "）", "〕", "〉", "》", "】", "＞", "≫"
                    bIn = False
                    sKakkoE = str2
                    ' str is the note with 巻 removed and is used only for the test. The copy added
                    ' to Ret still holds the original text, including 巻.
                    str = Trim(sKakkoVol.Replace("巻", ""))
                    If bVol AndAlso (IsNumeric(str) _
                        Or str = "上" Or str = "中" Or str = "下" _
                        Or str = "天" Or str = "地") Then
                        Ret &= sKakkoS & sKakkoVol & sKakkoE
                    End If
                    ' The content is cleared on every closing bracket. A closing bracket with no
                    ' opener therefore sees empty content, fails the IsNumeric test and adds
                    ' nothing. Text after an opener that is never closed stays in sKakkoVol and is
                    ' dropped.
                    sKakkoVol = ""
                Case Else
                    If Not bIn Then
                        Ret &= str2
                    Else
                        sKakkoVol &= str2
                    End If
            End Select
        Next

        ' One Replace pass halves runs rather than collapsing them, so four half-width spaces
        ' become two. TrimDoubleSpace loops until no pair remains.
        Ret = Ret.Replace("  ", " ")
        Ret = Ret.Replace("　　", "　")
        Return Trim(Ret)
    End Function

    ''' <summary>
    ''' Collects the characters found between SText and EText, inserting a space after each closing
    ''' delimiter. For AText "a(b)c(d)" with "(" and ")", the outside characters "a" and "c" are
    ''' skipped, giving "b d " and then "b d" after Trim. Each delimiter is compared with one
    ''' character at a time, so a delimiter longer than one character never matches. When SText
    ''' equals EText the first Case wins, so every match opens a run.
    ''' </summary>
    Public Shared Function GetKakkoValue(ByVal AText As String, ByVal SText As String, ByVal EText As String) As String
        If AText Is Nothing OrElse AText.Length = 0 Then
            Return ""
        End If

        Dim Ret As String = ""
        Dim bIn As Boolean = False
        Dim str As String

        ' A closing delimiter with no opener still adds a space, and Trim removes such spaces only
        ' at the ends.
        For Each str In AText
            Select Case str
                Case SText
                    bIn = True
                Case EText
                    bIn = False
                    Ret &= " "
                Case Else
                    If bIn Then
                        Ret &= str
                    End If
            End Select
        Next

        Return Trim(Ret)
    End Function

    ''' <summary>
    ''' Converts katakana to hiragana with StrConv and romanizes the result with Hira2Roma. If
    ''' either step throws, the input comes back unchanged.
    ''' </summary>
    Public Shared Function Kata2Roma(ByVal AText As String) As String
        Try
            Return CTextConv.Hira2Roma(StrConv(AText, VbStrConv.Hiragana))
        Catch ex As Exception
            Return AText
        End Try
    End Function

    ''' <summary>
    ''' Romanizes hiragana through a fixed sequence of replacements, so order matters: three-kana
    ''' and two-kana sequences are replaced before the single kana they start with. For "きゃ", the きゃ
    ''' rule gives "kya"; if the き rule ran first, the text would become "ki" followed by ゃ, which
    ''' the small-kana rules later spell "lya". Kana whose spelling depends on a neighbour (う, ん, ー,
    ''' っ) are left for the loops at the end, which then see Latin letters around them.
    ''' </summary>
    Public Shared Function Hira2Roma(ByVal AText As String) As String
        ' These rules match the katakana ヴ. The plain ヴ rule comes last among them, so the pairs
        ' with a small kana are matched first.
        AText = AText.Replace("ヴゃ", "vya")
        AText = AText.Replace("ヴゅ", "vyu")
        AText = AText.Replace("ヴょ", "vyo")
        AText = AText.Replace("ヴぁ", "va")
        AText = AText.Replace("ヴぃ", "vi")
        AText = AText.Replace("ヴぅ", "vu")
        AText = AText.Replace("ヴぇ", "ve")
        AText = AText.Replace("ヴぉ", "vo")
        AText = AText.Replace("ヴ", "vu")
        AText = AText.Replace("うゃ", "wha")
        AText = AText.Replace("うゅ", "whu")
        AText = AText.Replace("うょ", "who")
        AText = AText.Replace("うぁ", "wha")
        AText = AText.Replace("うぃ", "whi")
        AText = AText.Replace("うぅ", "uu")
        AText = AText.Replace("うぇ", "whe")
        AText = AText.Replace("うぉ", "who")
        ' おお and おう followed by a vowel kana are matched before the bare おお and おう rules. So "おおい"
        ' gives "ooi", while "おお" with no vowel after it gives "oh".
        AText = AText.Replace("おおあ", "ooa")
        AText = AText.Replace("おおい", "ooi")
        AText = AText.Replace("おおう", "oou")
        AText = AText.Replace("おおえ", "ooe")
        AText = AText.Replace("おお", "oh")
        AText = AText.Replace("おうあ", "ooa")
        AText = AText.Replace("おうい", "ooi")
        AText = AText.Replace("おうえ", "ooe")
        AText = AText.Replace("おう", "oh")
        AText = AText.Replace("いぃ", "yi")
        AText = AText.Replace("いぇ", "ye")
        AText = AText.Replace("きゃ", "kya")
        AText = AText.Replace("きゅ", "kyu")
        AText = AText.Replace("きょ", "kyo")
        AText = AText.Replace("きぁ", "kya")
        AText = AText.Replace("きぃ", "kyi")
        AText = AText.Replace("きぅ", "kyu")
        AText = AText.Replace("きぇ", "kye")
        AText = AText.Replace("きぉ", "kyo")
        AText = AText.Replace("くゃ", "qya")
        AText = AText.Replace("くゅ", "qyu")
        AText = AText.Replace("くょ", "qyo")
        AText = AText.Replace("くぁ", "qwa")
        AText = AText.Replace("くぃ", "qwi")
        AText = AText.Replace("くぅ", "qwu")
        AText = AText.Replace("くぇ", "qwe")
        AText = AText.Replace("くぉ", "qwo")
        AText = AText.Replace("しゃ", "sha")
        AText = AText.Replace("しゅ", "shu")
        AText = AText.Replace("しょ", "sho")
        AText = AText.Replace("しぁ", "sya")
        AText = AText.Replace("しぃ", "syi")
        AText = AText.Replace("しぅ", "syu")
        AText = AText.Replace("しぇ", "sye")
        AText = AText.Replace("しぉ", "syo")
        AText = AText.Replace("すゃ", "sya")
        AText = AText.Replace("すゅ", "syu")
        AText = AText.Replace("すょ", "syo")
        AText = AText.Replace("すぁ", "swa")
        AText = AText.Replace("すぃ", "swi")
        AText = AText.Replace("すぅ", "swu")
        AText = AText.Replace("すぇ", "swe")
        AText = AText.Replace("すぉ", "swo")
        AText = AText.Replace("ちゃ", "cha")
        AText = AText.Replace("ちゅ", "chu")
        AText = AText.Replace("ちょ", "cho")
        AText = AText.Replace("ちぁ", "cha")
        AText = AText.Replace("ちぃ", "chi")
        AText = AText.Replace("ちぅ", "chu")
        AText = AText.Replace("ちぇ", "che")
        AText = AText.Replace("ちぉ", "cho")
        AText = AText.Replace("つゃ", "tya")
        AText = AText.Replace("つゅ", "tyu")
        AText = AText.Replace("つょ", "tyo")
        AText = AText.Replace("つぁ", "tha")
        AText = AText.Replace("つぃ", "thi")
        AText = AText.Replace("つぅ", "thu")
        AText = AText.Replace("つぇ", "the")
        AText = AText.Replace("つぉ", "tho")
        AText = AText.Replace("てゃ", "tja")
        AText = AText.Replace("てゅ", "tju")
        AText = AText.Replace("てょ", "tjo")
        AText = AText.Replace("てぁ", "twa")
        AText = AText.Replace("てぃ", "twi")
        AText = AText.Replace("てぅ", "twu")
        AText = AText.Replace("てぇ", "twe")
        AText = AText.Replace("てぉ", "two")
        AText = AText.Replace("とゃ", "tya")
        AText = AText.Replace("とゅ", "tyu")
        AText = AText.Replace("とょ", "tyo")
        AText = AText.Replace("とぁ", "twa")
        AText = AText.Replace("とぃ", "twi")
        AText = AText.Replace("とぅ", "twu")
        AText = AText.Replace("とぇ", "twe")
        AText = AText.Replace("とぉ", "two")
        AText = AText.Replace("にゃ", "nya")
        AText = AText.Replace("にゅ", "nyu")
        AText = AText.Replace("にょ", "nyo")
        AText = AText.Replace("にぁ", "nya")
        AText = AText.Replace("にぃ", "nhi")
        AText = AText.Replace("にぅ", "nhu")
        AText = AText.Replace("にぇ", "nhe")
        AText = AText.Replace("にぉ", "nho")
        AText = AText.Replace("ぬゃ", "nya")
        AText = AText.Replace("ぬゅ", "nyu")
        AText = AText.Replace("ぬょ", "nyo")
        AText = AText.Replace("ぬぁ", "nwa")
        AText = AText.Replace("ぬぃ", "nwi")
        AText = AText.Replace("ぬぅ", "nwu")
        AText = AText.Replace("ぬぇ", "nwe")
        AText = AText.Replace("ぬぉ", "nwo")
        AText = AText.Replace("ひゃ", "hya")
        AText = AText.Replace("ひゅ", "hyu")
        AText = AText.Replace("ひょ", "hyo")
        AText = AText.Replace("ひぁ", "hya")
        AText = AText.Replace("ひぃ", "hyi")
        AText = AText.Replace("ひぅ", "hyu")
        AText = AText.Replace("ひぇ", "hye")
        AText = AText.Replace("ひぉ", "hyo")
        AText = AText.Replace("ふゃ", "fya")
        AText = AText.Replace("ふゅ", "fyu")
        AText = AText.Replace("ふょ", "fyo")
        AText = AText.Replace("ふぁ", "fha")
        AText = AText.Replace("ふぃ", "fhi")
        AText = AText.Replace("ふぅ", "fhu")
        AText = AText.Replace("ふぇ", "fhe")
        AText = AText.Replace("ふぉ", "fho")
        AText = AText.Replace("ほゃ", "hya")
        AText = AText.Replace("ほゅ", "hyu")
        AText = AText.Replace("ほょ", "hyo")
        AText = AText.Replace("ほぁ", "hwa")
        AText = AText.Replace("ほぃ", "hwi")
        AText = AText.Replace("ほぅ", "hwu")
        AText = AText.Replace("ほぇ", "hwe")
        AText = AText.Replace("ほぉ", "hwo")
        AText = AText.Replace("みゃ", "mya")
        AText = AText.Replace("みゅ", "myu")
        AText = AText.Replace("みょ", "myo")
        AText = AText.Replace("みぁ", "mya")
        AText = AText.Replace("みぃ", "myi")
        AText = AText.Replace("みぅ", "myu")
        AText = AText.Replace("みぇ", "mye")
        AText = AText.Replace("みぉ", "myo")
        AText = AText.Replace("むゃ", "mya")
        AText = AText.Replace("むゅ", "myu")
        AText = AText.Replace("むょ", "myo")
        AText = AText.Replace("むぁ", "mwa")
        AText = AText.Replace("むぃ", "mwi")
        AText = AText.Replace("むぅ", "mwu")
        AText = AText.Replace("むぇ", "mwe")
        AText = AText.Replace("むぉ", "mwo")
        AText = AText.Replace("りゃ", "rya")
        AText = AText.Replace("りゅ", "ryu")
        AText = AText.Replace("りょ", "ryo")
        AText = AText.Replace("りぁ", "ra")
        AText = AText.Replace("りぃ", "ri")
        AText = AText.Replace("りぅ", "ru")
        AText = AText.Replace("りぇ", "re")
        AText = AText.Replace("りぉ", "ro")
        AText = AText.Replace("るゃ", "rya")
        AText = AText.Replace("るゅ", "ryu")
        AText = AText.Replace("るょ", "ryo")
        AText = AText.Replace("るぁ", "rwa")
        AText = AText.Replace("るぃ", "rwi")
        AText = AText.Replace("るぅ", "rwu")
        AText = AText.Replace("るぇ", "rwe")
        AText = AText.Replace("るぉ", "rwo")
        AText = AText.Replace("ぎゃ", "gya")
        AText = AText.Replace("ぎゅ", "gyu")
        AText = AText.Replace("ぎょ", "gyo")
        AText = AText.Replace("ぎぁ", "gya")
        AText = AText.Replace("ぎぃ", "gyi")
        AText = AText.Replace("ぎぅ", "gyu")
        AText = AText.Replace("ぎぇ", "gye")
        AText = AText.Replace("ぎぉ", "gyo")
        AText = AText.Replace("ぐゃ", "gya")
        AText = AText.Replace("ぐゅ", "gyu")
        AText = AText.Replace("ぐょ", "gyo")
        AText = AText.Replace("ぐぁ", "gwa")
        AText = AText.Replace("ぐぃ", "gwi")
        AText = AText.Replace("ぐぅ", "gwu")
        AText = AText.Replace("ぐぇ", "gwe")
        AText = AText.Replace("ぐぉ", "gwo")
        AText = AText.Replace("じゃ", "ja")
        AText = AText.Replace("じゅ", "ju")
        AText = AText.Replace("じょ", "jo")
        AText = AText.Replace("じぁ", "ja")
        AText = AText.Replace("じぃ", "ji")
        AText = AText.Replace("じぅ", "ju")
        AText = AText.Replace("じぇ", "je")
        AText = AText.Replace("じぉ", "jo")
        AText = AText.Replace("ずゃ", "zya")
        AText = AText.Replace("ずゅ", "zyu")
        AText = AText.Replace("ずょ", "zyo")
        AText = AText.Replace("ずぁ", "zwa")
        AText = AText.Replace("ずぃ", "zwi")
        AText = AText.Replace("ずぅ", "zwu")
        AText = AText.Replace("ずぇ", "zwe")
        AText = AText.Replace("ずぉ", "zwo")
        AText = AText.Replace("ぢゃ", "ja")
        AText = AText.Replace("ぢゅ", "ju")
        AText = AText.Replace("ぢょ", "jo")
        AText = AText.Replace("ぢぁ", "ja")
        AText = AText.Replace("ぢぃ", "ji")
        AText = AText.Replace("ぢぅ", "ju")
        AText = AText.Replace("ぢぇ", "je")
        AText = AText.Replace("ぢぉ", "jo")
        AText = AText.Replace("でゃ", "dja")
        AText = AText.Replace("でゅ", "dju")
        AText = AText.Replace("でょ", "djo")
        AText = AText.Replace("でぁ", "dja")
        AText = AText.Replace("でぃ", "dji")
        AText = AText.Replace("でぅ", "dju")
        AText = AText.Replace("でぇ", "dje")
        AText = AText.Replace("でぉ", "djo")
        AText = AText.Replace("どゃ", "dya")
        AText = AText.Replace("どゅ", "dyu")
        AText = AText.Replace("どょ", "dyo")
        AText = AText.Replace("どぁ", "dwa")
        AText = AText.Replace("どぃ", "dwi")
        AText = AText.Replace("どぅ", "dwu")
        AText = AText.Replace("どぇ", "dwe")
        AText = AText.Replace("どぉ", "dwo")
        AText = AText.Replace("ばゃ", "bya")
        AText = AText.Replace("ばゅ", "byu")
        AText = AText.Replace("ばょ", "byo")
        AText = AText.Replace("ばぁ", "ba")
        AText = AText.Replace("ばぃ", "bi")
        AText = AText.Replace("ばぅ", "bu")
        AText = AText.Replace("ばぇ", "be")
        AText = AText.Replace("ばぉ", "bo")
        AText = AText.Replace("びゃ", "bya")
        AText = AText.Replace("びゅ", "byu")
        AText = AText.Replace("びょ", "byo")
        AText = AText.Replace("びぁ", "bya")
        AText = AText.Replace("びぃ", "byi")
        AText = AText.Replace("びぅ", "byu")
        AText = AText.Replace("びぇ", "bye")
        AText = AText.Replace("びぉ", "byo")
        AText = AText.Replace("ぶゃ", "bya")
        AText = AText.Replace("ぶゅ", "byu")
        AText = AText.Replace("ぶょ", "byo")
        AText = AText.Replace("ぶぁ", "bwa")
        AText = AText.Replace("ぶぃ", "bwi")
        AText = AText.Replace("ぶぅ", "bwu")
        AText = AText.Replace("ぶぇ", "bwe")
        AText = AText.Replace("ぶぉ", "bwo")
        AText = AText.Replace("ぱゃ", "pya")
        AText = AText.Replace("ぱゅ", "pyu")
        AText = AText.Replace("ぱょ", "pyo")
        AText = AText.Replace("ぱぁ", "pa")
        AText = AText.Replace("ぱぃ", "pi")
        AText = AText.Replace("ぱぅ", "pu")
        AText = AText.Replace("ぱぇ", "pe")
        AText = AText.Replace("ぱぉ", "po")
        AText = AText.Replace("ぷゃ", "pya")
        AText = AText.Replace("ぷゅ", "pyu")
        AText = AText.Replace("ぷょ", "pyo")
        AText = AText.Replace("ぷぁ", "pwa")
        AText = AText.Replace("ぷぃ", "pwi")
        AText = AText.Replace("ぷぅ", "pwu")
        AText = AText.Replace("ぷぇ", "pwe")
        AText = AText.Replace("ぷぉ", "pwo")
        ' Single kana come after every pair that starts with them. う and ん have no rule here and
        ' are resolved by the loops below.
        AText = AText.Replace("か", "ka")
        AText = AText.Replace("き", "ki")
        AText = AText.Replace("く", "ku")
        AText = AText.Replace("け", "ke")
        AText = AText.Replace("こ", "ko")
        AText = AText.Replace("さ", "sa")
        AText = AText.Replace("し", "shi")
        AText = AText.Replace("す", "su")
        AText = AText.Replace("せ", "se")
        AText = AText.Replace("そ", "so")
        AText = AText.Replace("た", "ta")
        AText = AText.Replace("ち", "chi")
        AText = AText.Replace("つ", "tsu")
        AText = AText.Replace("て", "te")
        AText = AText.Replace("と", "to")
        AText = AText.Replace("な", "na")
        AText = AText.Replace("に", "ni")
        AText = AText.Replace("ぬ", "nu")
        AText = AText.Replace("ね", "ne")
        AText = AText.Replace("の", "no")
        AText = AText.Replace("は", "ha")
        AText = AText.Replace("ひ", "hi")
        AText = AText.Replace("ふ", "hu")
        AText = AText.Replace("へ", "he")
        AText = AText.Replace("ほ", "ho")
        AText = AText.Replace("ま", "ma")
        AText = AText.Replace("み", "mi")
        AText = AText.Replace("む", "mu")
        AText = AText.Replace("め", "me")
        AText = AText.Replace("も", "mo")
        AText = AText.Replace("や", "ya")
        AText = AText.Replace("ゆ", "yu")
        AText = AText.Replace("よ", "yo")
        AText = AText.Replace("ら", "ra")
        AText = AText.Replace("り", "ri")
        AText = AText.Replace("る", "ru")
        AText = AText.Replace("れ", "re")
        AText = AText.Replace("ろ", "ro")
        AText = AText.Replace("わ", "wa")
        AText = AText.Replace("を", "wo")
        AText = AText.Replace("が", "ga")
        AText = AText.Replace("ぎ", "gi")
        AText = AText.Replace("ぐ", "gu")
        AText = AText.Replace("げ", "ge")
        AText = AText.Replace("ご", "go")
        AText = AText.Replace("ざ", "za")
        AText = AText.Replace("じ", "ji")
        AText = AText.Replace("ず", "zu")
        AText = AText.Replace("ぜ", "ze")
        AText = AText.Replace("ぞ", "zo")
        AText = AText.Replace("だ", "da")
        AText = AText.Replace("ぢ", "ji")
        AText = AText.Replace("づ", "zu")
        AText = AText.Replace("で", "de")
        AText = AText.Replace("ど", "do")
        AText = AText.Replace("ば", "ba")
        AText = AText.Replace("び", "bi")
        AText = AText.Replace("ぶ", "bu")
        AText = AText.Replace("べ", "be")
        AText = AText.Replace("ぼ", "bo")
        AText = AText.Replace("ぱ", "pa")
        AText = AText.Replace("ぴ", "pi")
        AText = AText.Replace("ぷ", "pu")
        AText = AText.Replace("ぺ", "pe")
        AText = AText.Replace("ぽ", "po")
        AText = AText.Replace("あ", "a")
        AText = AText.Replace("い", "i")
        AText = AText.Replace("え", "e")
        AText = AText.Replace("お", "o")
        ' Small kana still present at this point, such as a ゃ that follows no consonant kana, are
        ' spelled with a leading l.
        AText = AText.Replace("ゃ", "lya")
        AText = AText.Replace("ゅ", "lyu")
        AText = AText.Replace("ょ", "lyo")
        AText = AText.Replace("ぁ", "la")
        AText = AText.Replace("ぃ", "li")
        AText = AText.Replace("ぅ", "lu")
        AText = AText.Replace("ぇ", "le")
        AText = AText.Replace("ぉ", "lo")
        AText = AText.Replace("ゎ", "lwa")
        AText = AText.Replace("ヶ", "ke")
        AText = AText.Replace("ヵ", "ka")
        AText = AText.Replace("～", "-")

        ' Each loop below replaces the first remaining occurrence and searches again until none is
        ' left. InStr returns a 1-based position, so Substring(iPos - 2, 1) is the character
        ' before the match and Substring(iPos, 1) the character after it.
        Dim iPos As Integer
        Dim sTmp As String

        ' う after o becomes h unless a vowel follows. "こう" reaches this loop as "ko" then う and
        ' gives "koh", while "こうえ" gives "koue". Everywhere else, including at the start of the
        ' text, う becomes u.
        iPos = InStr(AText, "う")
        Do While iPos <> 0
            Dim sBef As String
            Dim sAft As String
            sTmp = "u"
            If iPos > 1 Then
                sBef = AText.Substring(iPos - 2, 1)
                sAft = ""
                If iPos < AText.Length Then
                    sAft = AText.Substring(iPos, 1)
                End If
                Select Case sBef
                    Case "o"
                        Select Case sAft
                            Case "a", "e", "i", "o", "u"
                                sTmp = "u"
                            Case Else
                                sTmp = "h"
                        End Select
                    Case Else
                        sTmp = "u"
                End Select
            End If
            AText = AText.Substring(0, iPos - 1) & sTmp & AText.Substring(iPos)
            iPos = InStr(AText, "う")
        Loop

        ' ん becomes m before b, m or p, n' before a vowel, and n otherwise or at the end. "きんえん"
        ' reaches this loop as "ki", ん, "e", ん. The first ん is followed by e and becomes n', and
        ' the second is last and becomes n, giving "kin'en".
        iPos = InStr(AText, "ん")
        Do While iPos <> 0
            Dim sAft As String
            sTmp = "n"
            If iPos < AText.Length Then
                sAft = AText.Substring(iPos, 1)
                Select Case sAft
                    Case "b", "m", "p"
                        sTmp = "m"
                    Case "a", "e", "i", "o", "u"
                        sTmp = "n'"
                End Select
            End If
            AText = AText.Substring(0, iPos - 1) & sTmp & AText.Substring(iPos)
            iPos = InStr(AText, "ん")
        Loop

        ' ー after o becomes h, after another vowel repeats that vowel, and otherwise, or at the
        ' start, becomes -. The "o" case is listed before the vowel list, so "こー" gives "koh"
        ' while "かー" gives "kaa".
        iPos = InStr(AText, "ー")
        Do While iPos <> 0
            Dim sBef As String
            sTmp = "-"
            If iPos > 1 Then
                sBef = AText.Substring(iPos - 2, 1)
                Select Case sBef
                    Case "o"
                        sTmp = "h"
                    Case "a", "e", "i", "o", "u"
                        sTmp = sBef
                    Case Else
                        sTmp = "-"
                End Select
            End If
            AText = AText.Substring(0, iPos - 1) & sTmp & AText.Substring(iPos)
            iPos = InStr(AText, "ー")
        Loop

        ' っ doubles the following letter, using t before c, and is dropped before a vowel or at
        ' the end. "かった" gives "katta", and "まっちゃ" gives "matcha" because ちゃ is already "cha".
        iPos = InStr(AText, "っ")
        Do While iPos <> 0
            Dim sAft As String
            sTmp = ""
            If iPos < AText.Length Then
                sAft = AText.Substring(iPos, 1)
                Select Case sAft
                    Case "c"
                        sTmp = "t"
                    Case "a", "e", "i", "o", "u"
                        sTmp = ""
                    Case Else
                        sTmp = sAft
                End Select
            End If
            AText = AText.Substring(0, iPos - 1) & sTmp & AText.Substring(iPos)
            iPos = InStr(AText, "っ")
        Loop

        ' Japanese punctuation and corner brackets become ASCII marks, in both full-width and
        ' half-width forms. The final StrConv then narrows any remaining full-width characters; if
        ' it throws, the text is returned without narrowing.
        AText = AText.Replace("、", ",")
        AText = AText.Replace("。", ".")
        AText = AText.Replace("・", " ")
        AText = AText.Replace("､", ",")
        AText = AText.Replace("｡", ".")
        AText = AText.Replace("･", " ")
        AText = AText.Replace("「", """")
        AText = AText.Replace("」", """")
        AText = AText.Replace("『", """")
        AText = AText.Replace("』", """")
        AText = AText.Replace("｢", """")
        AText = AText.Replace("｣", """")
        Try
            Return StrConv(AText, VbStrConv.Narrow)
        Catch ex As Exception
            Return AText
        End Try
    End Function

    ''' <summary>
    ''' Splits AText into alternating runs: characters for which Asc returns a negative value, and
    ''' all others. The first element is reserved for a run of the second kind, so "ab漢字c" gives
    ''' {"ab", "漢字", "c"} while "漢字ab" gives {"", "漢字", "ab"}. Empty text gives one empty string.
    ''' </summary>
    Public Shared Function SplitZen(ByVal AText As String) As String()
        Dim ssFrom(0) As String
        ssFrom(0) = ""

        Dim iChk As Integer = 0
        Dim bZen As Boolean
        Dim sTmp As String

        If AText = "" Then
            Return ssFrom
        End If
        bZen = False
        For Each sTmp In AText
            ' A new element is opened whenever the negative-code test differs from the previous
            ' character. ReDim Preserve leaves the new element Nothing, and the &= on the next
            ' line turns it into a string.
            If bZen <> (Asc(sTmp) < 0) Then
                bZen = (Asc(sTmp) < 0)
                iChk += 1
                ReDim Preserve ssFrom(iChk)
            End If
            ssFrom(iChk) &= sTmp
        Next

        Return ssFrom
    End Function

    ''' <summary>
    ''' Gets the hiragana reading of AText through Kanji2Yomi, then romanizes it with Hira2Roma.
    ''' </summary>
    Public Shared Function Kanji2Roma(ByVal hWnd As IntPtr, ByVal AText As String) As String
        Return CTextConv.Hira2Roma(CTextConv.Kanji2Yomi(hWnd, AText, False))
    End Function

    ''' <summary>
    ''' Returns the reading of AText in katakana when bKata is True, otherwise in hiragana. Only
    ''' runs from SplitZen whose first character has a negative Asc code are sent to Kanji2Hira;
    ''' other runs, and any run whose lookup throws, keep their text. The joined result is trimmed
    ''' and converted with StrConv, and if that throws, the trimmed text is returned as it was.
    ''' </summary>
    Public Shared Function Kanji2Yomi(ByVal hWnd As IntPtr, ByVal AText As String, ByVal bKata As Boolean) As String
        Dim sRet As String
        Dim ssFrom() As String
        Dim I As Integer

        ssFrom = CTextConv.SplitZen(AText)
        For I = 0 To ssFrom.Length - 1
            If ssFrom(I) <> "" Then
                ' SplitZen never mixes both kinds in one run, so testing the first character
                ' classifies the whole run. The empty first element SplitZen may return is skipped
                ' by the check above.
                If (Asc(Left(ssFrom(I), 1)) < 0) Then
                    Try
                        ssFrom(I) = CTextConv.Kanji2Hira(hWnd, ssFrom(I))
                    Catch ex2 As Exception
                        Continue For
                    End Try
                End If
            End If
        Next
        sRet = Trim(String.Join("", ssFrom))
        Try
            If bKata = True Then
                sRet = StrConv(sRet, VbStrConv.Katakana)
            Else
                sRet = StrConv(sRet, VbStrConv.Hiragana)
            End If
        Catch ex As Exception
            Return sRet
        End Try

        Return sRet
    End Function

    Public Shared Function TrimDoubleSpace(ByVal txt As String) As String
        Do While InStr(txt, "　　") <> 0
            txt = txt.Replace("　　", "　")
        Loop
        Do While InStr(txt, "  ") <> 0
            txt = txt.Replace("  ", " ")
        Loop
        Do While InStr(txt, "　 ") <> 0
            txt = txt.Replace("　 ", " ")
        Loop
        Return txt
    End Function


    ''' <summary>
    ''' Sequential layout makes the fields match, in order, the 32-bit header at the start of the
    ''' buffer filled by ImmGetConversionList, so Marshal.PtrToStructure can copy them. Because it
    ''' is a class, PtrToStructure fills the existing instance in place.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class CANDIDATELIST
        Public dwSize As Integer
        Public dwStyle As Integer
        Public dwCount As Integer
        Public dwSelection As Integer
        Public dwPageStart As Integer
        Public dwPageSize As Integer
        ''' <summary>
        ''' Only the first entry of the offset table is declared. Kanji2Hira uses it as the byte
        ''' position of the first candidate string.
        ''' </summary>
        Public dwOffset As Integer
    End Class

End Class
