' テスト共通: 一時フォルダ、Shift_JISのテキスト、メインウィンドウ
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestUtil
    ''' <summary>
    ''' Every test text file is written with this encoding through WriteSJis.
    ''' </summary>
    Public ReadOnly SJis As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>空の一時フォルダ</summary>
    Public Function NewDir() As String
        ' A hyphen-free GUID keeps each folder unique, so no two tests share files. The folders
        ' are not deleted here.
        Dim d As String = Path.Combine(Path.GetTempPath(), "t2e_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>行をCRLFでつなぎ、Shift_JISで書く</summary>
    Public Function WriteSJis(ByVal file As String, ByVal ParamArray lines() As String) As String
        ' A CRLF also follows the last line, so the file ends with a line break.
        IO.File.WriteAllBytes(file, SJis.GetBytes(String.Join(vbCrLf, lines) & vbCrLf))
        Return file
    End Function

    ''' <summary>開いたメッセージボックスを閉じ続けるタイマー(MonoのMessageBoxFormもOpenFormsに入る)</summary>
    Public Function CloseMessageBoxes() As Windows.Forms.Timer
        ' Tick runs on the UI thread while a modal box pumps messages. ToArray copies OpenForms
        ' first because closing a form changes that collection. Boxes are matched by type name
        ' only.
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                                   If frm.GetType.Name = "MessageBoxForm" Then frm.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>既定の設定と、プログラムのフォルダの外字表・アクセント表を読んだメインウィンドウ</summary>
    Public Function NewMain() As frmMain
        ' Settings are replaced on every call so values set by an earlier test cannot leak into
        ' the next.
        g.Ini = New CIni
        g.Ini.Parse = -1
        g.bBatch = False
        Dim f As New frmMain
        f.GaijiTable.LoadINI(Path.Combine(g.GetAppPath(), "gaiji.ini"))
        f.AccentTable.LoadINI(Path.Combine(g.GetAppPath(), "accent.ini"))
        Return f
    End Function
End Module
