' Converts audio files by running external command-line tools. Main loads the INI settings, reads
' the command line and picks a mode from the argument count and the file extensions. Each mode
' fills shared GV fields (CD, Input, Output, Orgname, Cover, CueSheet, LogFile, name) that later
' steps read, so the order of calls matters. Encoding runs EacEncode or WvEncode, then
' FindAddFile, then WavPackEncode or FlacEncode; those two first run CueSheetRead, which may
' rename Output, and APEv2Check, which enforces a size limit. Decoding runs wvdecode, then
' WavPackDecode or FlacDecode, and wv2lame pulls cover art from an archived file before running
' LAME. A missing tool or a failed tool run is logged with WriteLog and ends the process with exit
' code 255; a finished run exits with 0.
Imports System.IO
Imports System.Text
Imports easywavpack.CF
Imports System.Drawing.Imaging

Module Module1

    <STAThread()>
    Sub Main()

        ' Any exception that escapes a mode is logged, and the process exits with 255, so callers
        ' only ever see exit code 0 or 255.
        Try
            '自分自身のプロセスを取得する
            Dim p As Process = Process.GetCurrentProcess()
            ' Moves this process's own main window to (0,10) at zero size while setup runs; it is
            ' enlarged to 50x50 only once a command-line job is known.
            MoveWindow(p.MainWindowHandle, 0, 10, 0, 0, 1)

            'ログファイル出力
            Try
                ' When AppStart returns True, the log file is emptied so the run starts a fresh
                ' log; any error while doing so is swallowed and logging simply appends.
                If AppStart() Then
                    IO.File.WriteAllText(GV.filePath, "", GV.enc)
                End If
            Catch ex As Exception

            End Try
            ' This is the first log line written after the log was possibly truncated, so every
            ' run's log begins with the program's identity.
            WriteLog(GV.SoftName & " " & GV.Version & "(" & GV.LastUpdate & ") Program:" & GV.Programmer)

            'iniファイルチェック
            GV.LoadINI()

            '引数分離
            'エラーチェック
            If Not GetCommand(GV.CLAr) Then
                ' GetCommand fills GV.CLAr with the split arguments; the mode checks below depend
                ' only on how many entries it holds.
                WriteLog("コマンド抜き出しでエラーが発生しました")
                Environment.Exit(255)
            End If

            'D＆Ｄ時設定ダイアログ起動
            If GV.CLAr.Count = 0 Then
                ' With no arguments the settings form is shown, and the process still ends with
                ' 255 after the form closes, so no encoding happens in this path.
                WriteLog("コマンドラインオプションが指定されていません")
                Dim myform As New Form1
                Application.Run(myform)
                Environment.Exit(255)
            End If

            ' From here on the argument count selects the mode: 1 means encode or decode by
            ' extension, 3 means the EAC form, 7 means the LAME form.
            MoveWindow(p.MainWindowHandle, 0, 10, 50, 50, 1)

            '通常エンコード
            If GV.CLAr.Count = 1 Then
                ' The extension is compared in lower case, so ".WAV" counts as ".wav".
                Dim Extension As String = LCase(System.IO.Path.GetExtension(GV.CLAr(0)))
                ' Example: "C:\m\a.WAV" becomes ".wav" and encodes; "x.flac" or "x.wv" decodes to
                ' WAV; any other extension ends the run with 255.
                If Extension = ".wav" Then
                    'wavエンコードモード
                    GV.Mode = "encode"
                    WvEncode()
                ElseIf Extension = ".wv" Or Extension = ".flac" Then
                    'デコードモード
                    GV.Mode = "decode"
                    wvdecode()
                Else
                    WriteLog("入力ファイルが不正です")
                    Environment.Exit(255)
                End If
            End If

            'EacEncode(eacオプション)
            If GV.CLAr.Count = 3 Then
                ' Here the extensions of the first two arguments are compared exactly as given,
                ' and the second one (".wv" or ".flac") later chooses the encoder inside
                ' EacEncode.
                If System.IO.Path.GetExtension(GV.CLAr(0)) = ".wav" And System.IO.Path.GetExtension(GV.CLAr(1)) = ".wv" Then
                    'Eac Encode
                    GV.Mode = "eac"
                    EacEncode()
                ElseIf System.IO.Path.GetExtension(GV.CLAr(0)) = ".wav" And System.IO.Path.GetExtension(GV.CLAr(1)) = ".flac" Then
                    'Eac Encode
                    GV.Mode = "eac"
                    EacEncode()
                Else
                    WriteLog("コマンドラインオプションが不正です")
                    Environment.Exit(255)
                End If
            End If

            'wv2lame
            If GV.CLAr.Count = 7 Then
                ' The first of the seven arguments must be exactly "lame"; wv2lame reads the other
                ' six by position.
                If GV.CLAr(0) = "lame" Then
                    GV.Mode = "lame"
                    wv2lame()
                Else
                    WriteLog("コマンドラインオプションが不正です")
                    Environment.Exit(255)
                End If
            End If

            ' An argument count other than 1, 3 or 7 leaves GV.Mode unset by the branches above,
            ' so this check ends the run with 255.
            If GV.Mode = "" Then
                WriteLog("コマンドラインオプションの数が一致しません")
                Environment.Exit(255)
            End If

            ' Reached only when the chosen mode returned without calling Environment.Exit itself.
            Environment.Exit(0)

        Catch ex As Exception

            WriteLog(ex.Message)
            Environment.Exit(255)

        End Try

    End Sub

    ''' <summary>
    ''' EAC mode: the first two arguments are file names relative to the current directory, and the
    ''' third supplies the original name used for the fallback and for matching side files.
    ''' </summary>
    Sub EacEncode()
        GV.CD = System.IO.Directory.GetCurrentDirectory()
        If Not Strings.Right(GV.CD, 1) = "\" Then
            ' Ensures a trailing backslash so file names can be appended directly, e.g. "C:\rip"
            ' becomes "C:\rip\"; a root such as "C:\" is left as is.
            GV.CD = GV.CD + "\"
        End If

        GV.Input = GV.CD & GV.CLAr(0)
        GV.Output = GV.CD & GV.CLAr(1)
        ' Only the base name of the third argument is kept, e.g. "C:\x\Album.wav" gives "Album".
        GV.Orgname = Path.GetFileNameWithoutExtension(GV.CLAr(2))

        If Not IO.File.Exists(GV.Input) Then
            ' Fallback when the temporary input is missing: with arguments "t.wav" "t.wv"
            ' "C:\x\Album.wav", the input becomes CD\Album.wav and the output CD\Album.wv.
            If IO.File.Exists(GV.CD & GV.Orgname & ".wav") Then
                GV.Input = GV.CD & GV.Orgname & ".wav"
                If System.IO.Path.GetExtension(GV.CLAr(1)) = ".wv" Then
                    GV.Output = GV.CD & GV.Orgname & ".wv"
                ElseIf System.IO.Path.GetExtension(GV.CLAr(1)) = ".flac" Then
                    GV.Output = GV.CD & GV.Orgname & ".flac"
                End If
            Else
                WriteLog("入力ファイルが存在しません")
                Environment.Exit(255)
            End If
        End If

        '余分ファイル検索
        FindAddFile()

        'エンコード
        If System.IO.Path.GetExtension(GV.CLAr(1)) = ".wv" Then
            ' The encoder is picked by the second argument's extension, not by the INI mode used
            ' in single-file encoding.
            WavPackEncode()
        ElseIf System.IO.Path.GetExtension(GV.CLAr(1)) = ".flac" Then
            FlacEncode()
        End If

    End Sub

    ''' <summary>
    ''' Fills only fields that are still empty, so any earlier value for Cover, CueSheet or LogFile
    ''' wins over the search.
    ''' </summary>
    Sub FindAddFile()
        If GV.Cover = "" Then
            ' Cover lookup order is: a file named after Orgname as .bmp, then .png, then .jpg,
            ' then any .bmp, .png or .jpg in CD; the first hit stops the search.
            GV.Cover = SearchStrFile(GV.CD, True, GV.Orgname, ".bmp")
        End If

        If GV.Cover = "" Then
            GV.Cover = SearchStrFile(GV.CD, True, GV.Orgname, ".png")
        End If

        If GV.Cover = "" Then
            GV.Cover = SearchStrFile(GV.CD, True, GV.Orgname, ".jpg")
        End If

        If GV.Cover = "" Then
            GV.Cover = SearchStrFile(GV.CD, True, "*", ".bmp")
        End If

        If GV.Cover = "" Then
            GV.Cover = SearchStrFile(GV.CD, True, "*", ".png")
        End If

        If GV.Cover = "" Then
            GV.Cover = SearchStrFile(GV.CD, True, "*", ".jpg")
        End If

        If GV.CueSheet = "" Then
            ' The cue sheet and the log follow the same pattern: a name matching Orgname first,
            ' then any file of that extension in CD.
            GV.CueSheet = SearchStrFile(GV.CD, True, GV.Orgname, ".cue")
        End If

        If GV.CueSheet = "" Then
            GV.CueSheet = SearchStrFile(GV.CD, True, "*", ".cue")
        End If

        If GV.LogFile = "" Then
            GV.LogFile = SearchStrFile(GV.CD, True, GV.Orgname, ".log")
        End If

        If GV.LogFile = "" Then
            GV.LogFile = SearchStrFile(GV.CD, True, "*", ".log")
        End If

        Console.WriteLine("")
        ' The resolved paths are logged so a run can be checked afterwards; an empty value means
        ' nothing was found.
        WriteLog("作業フォルダ : " & GV.CD)

        Console.WriteLine("")
        WriteLog("入力ファイル : " & GV.Input)
        WriteLog("出力ファイル : " & GV.Output)
        WriteLog("元のファイル名 : " & GV.Orgname)
        WriteLog("画像ファイル : " & GV.Cover)
        WriteLog("CUEファイル : " & GV.CueSheet)
        WriteLog("Logファイル : " & GV.LogFile)

    End Sub

    ''' <summary>
    ''' Single-file encode: the output goes next to the input, or into IniFolder when IniSaveMode is
    ''' "folder", with the extension set by IniMode.
    ''' </summary>
    Sub WvEncode()
        GV.CD = System.IO.Path.GetDirectoryName(GV.CLAr(0))
        If Not Strings.Right(GV.CD, 1) = "\" Then
            GV.CD = GV.CD + "\"
        End If

        ' Orgname is used both for the output name and as the key for FindAddFile's side-file
        ' search.
        GV.Orgname = Path.GetFileNameWithoutExtension(GV.CLAr(0))
        GV.Input = GV.CLAr(0)

        If GV.IniSaveMode = "folder" Then
            '出力フォルダ変更で出力
            If Not IO.Directory.Exists(GV.IniFolder) Then
                WriteLog("出力フォルダが存在しません")
                Environment.Exit(255)
            End If
            If GV.IniMode = "WavPack" Then
                ' IniFolder is concatenated without adding a separator, so it must already end in
                ' a backslash for the path to land inside it.
                GV.Output = GV.IniFolder & GV.Orgname & ".wv"
            ElseIf GV.IniMode = "FLAC" Then
                GV.Output = GV.IniFolder & GV.Orgname & ".flac"
            End If
        Else
            '通常
            If GV.IniMode = "WavPack" Then
                ' Example: "C:\m\a.wav" in WavPack mode gives "C:\m\a.wv"; if IniMode is neither
                ' "WavPack" nor "FLAC", Output stays unset and no encoder runs below.
                GV.Output = GV.CD & GV.Orgname & ".wv"
            ElseIf GV.IniMode = "FLAC" Then
                GV.Output = GV.CD & GV.Orgname & ".flac"
            End If
        End If

        '入力ファイル存在チェック
        If Not IO.File.Exists(GV.Input) Then
            WriteLog("入力ファイルが存在しません")
            Environment.Exit(255)
        End If

        '余分ファイル検索
        FindAddFile()

        ' CueSheetRead inside the encoder may still replace this Output with an "Artist - Title"
        ' name.
        If GV.IniMode = "WavPack" Then
            WavPackEncode()
        ElseIf GV.IniMode = "FLAC" Then
            FlacEncode()
        End If

    End Sub

    ''' <summary>
    ''' Decode mode: the output is always a .wav named after the input, placed beside it or in
    ''' IniFolder.
    ''' </summary>
    Sub wvdecode()
        GV.CD = System.IO.Path.GetDirectoryName(GV.CLAr(0))
        If Not Strings.Right(GV.CD, 1) = "\" Then
            GV.CD = GV.CD + "\"
        End If

        GV.Orgname = System.IO.Path.GetFileNameWithoutExtension(GV.CLAr(0))
        GV.Input = GV.CLAr(0)

        If GV.IniSaveMode = "folder" Then
            '出力フォルダ変更で出力
            If Not IO.Directory.Exists(GV.IniFolder) Then
                WriteLog("出力フォルダが存在しません")
                Environment.Exit(255)
            End If
            GV.Output = GV.IniFolder & GV.Orgname & ".wav"
        Else
            GV.Output = GV.CD & GV.Orgname & ".wav"
        End If

        If Not IO.File.Exists(GV.Input) Then
            WriteLog("入力ファイルが存在しません")
            Environment.Exit(255)
        End If

        WriteLog("入力ファイル : " & GV.Input)
        WriteLog("出力ファイル : " & GV.Output)

        'eac用デコード
        WriteLog("デコードします")
        If LCase(System.IO.Path.GetExtension(GV.Input)) = ".wv" Then
            ' The full decode (False) also writes the side files beside the output, including a
            ' .cue named after the output, which the block below edits.
            WavPackDecode(False)
        ElseIf LCase(System.IO.Path.GetExtension(GV.Input)) = ".flac" Then
            FlacDecode(False)
        End If

        'cueファイルパスチェンジ
        Try
            ' The cue sheet left by the decoder still names the original audio file, so its FILE
            ' entry is rewritten to point at the decoded WAV.
            If Not System.IO.File.Exists(System.IO.Path.GetDirectoryName(GV.Output) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".cue") Then
                WriteLog("cueファイルが存在しません")
            Else
                Dim file As String = System.IO.Path.GetDirectoryName(GV.Output) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".cue"
                ' Cue sheets are read and written as Shift_JIS here, matching how the other
                ' routines in this module handle them.
                Dim enc As Encoding = Encoding.GetEncoding("shift_jis")
                Dim str = System.IO.File.ReadAllText(file, enc)

                Dim Index As Integer = str.IndexOf("FILE """)
                Dim Index2 As Integer = 0
                Dim album As String = ""
                If Not Index = -1 Then
                    Index2 = str.IndexOf(""" WAVE" & vbCrLf, Index + 6)
                    ' Takes the text between `FILE "` (6 characters) and `" WAVE` plus CRLF; e.g.
                    ' FILE "Art - Alb.wv" WAVE yields "Art - Alb.wv".
                    album = str.Substring(Index + 6, Index2 - (Index + 6))
                    ' Replace swaps every occurrence of that name in the whole text, giving e.g.
                    ' FILE "out.wav" WAVE for an output of out.wav.
                    str = Replace(str, album, System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".wav")

                    Dim cuefile As String = System.IO.Path.GetDirectoryName(GV.Output) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".cue"
                    System.IO.File.WriteAllText(cuefile, str, enc)

                End If
            End If
        Catch ex As Exception
            ' Errors while editing the cue sheet are shown in a message box and do not change the
            ' exit code; the decoded WAV is already written.
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' LAME mode: arguments by position are "lame", the archive folder, artist, album, the -V
    ''' quality, the input WAV and the output MP3.
    ''' </summary>
    Sub wv2lame()

        Dim WvFolder As String = CStr(GV.CLAr(1))
        Dim EncArtist As String = CStr(GV.CLAr(2))
        Dim EncAlbum As String = CStr(GV.CLAr(3))
        ' EncV becomes LAME's -V value; the check below accepts only the single characters "0"
        ' through "9".
        GV.EncV = CStr(GV.CLAr(4))
        GV.Input = CStr(GV.CLAr(5))
        GV.Output = CStr(GV.CLAr(6))

        ' WavPackファイル保存フォルダ存在チェック
        If Not IO.Directory.Exists(GV.CLAr(1)) Then
            WriteLog("WavPackファイル保存フォルダが見つかりません")
            Environment.Exit(255)
        End If

        '単体オプションチェック
        If (GV.EncV = "0" Or GV.EncV = "1" Or GV.EncV = "2" Or GV.EncV = "3" Or GV.EncV = "4" Or GV.EncV = "5" Or GV.EncV = "6" Or GV.EncV = "7" Or GV.EncV = "8" Or GV.EncV = "9") Then
        Else
            WriteLog("単体オプション番号が不正です。０～９で指定してください")
            Environment.Exit(255)
        End If

        '一応ファイル名置換
        ReplaceFilenameSP(EncArtist)
        ' Artist and album are passed through ReplaceFilenameSP before they are used to build the
        ' file name searched below.
        ReplaceFilenameSP(EncAlbum)

        '入力ファイル検索
        If GV.InputLame = "" Then GV.InputLame = SearchStrFile(WvFolder, False, EncArtist & " " & EncAlbum, ".wv")
        ' The archive is looked up as "Artist Album" with .wv first and .flac second; the first
        ' match sets InputLame.
        If GV.InputLame = "" Then GV.InputLame = SearchStrFile(WvFolder, False, EncArtist & " " & EncAlbum, ".flac")

        WriteLog("入力ファイル ：" & GV.InputLame)

        '入力ファイルが見つかった場合
        If Not GV.InputLame = "" Then

            ' A random file name receives the extracted cover, so the extraction does not collide
            ' with existing files in the archive folder.
            GV.name = Path.GetRandomFileName()

            'iniファイルからデコード
            If System.IO.Path.GetExtension(GV.InputLame) = ".wv" Then
                'デコードしてOriginalファイル抽出
                WavPackDecode(True)
                '不要なwavファイルを削除する
                IO.File.Delete(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.InputLame) & ".wav")
            ElseIf System.IO.Path.GetExtension(GV.InputLame) = ".flac" Then
                'デコードしてOriginalファイル抽出
                FlacDecode(True)
            End If

            ' The cover exists only if the archive had one embedded; otherwise LAME runs without
            ' art.
            If IO.File.Exists(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & GV.name) Then
                'Imageに変換してサイズ比較で調整
                Dim Qua As Integer
                Dim Img As System.IO.FileInfo
                ' The JPEG quality steps down from 100 to 10 by 5. A result over 130000 bytes is
                ' deleted and the next quality is tried; e.g. 200 KB at 100 and 150 KB at 95 are
                ' deleted, while 120 KB at 90 is kept.
                For Qua = 100 To 10 Step -5
                    SaveImage(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & GV.name, Qua)
                    Img = New System.IO.FileInfo(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.name) & ".jpg")
                    WriteLog("画像ファイルサイズ " & CStr(Img.Length))
                    If Img.Length > 130000 Then
                        IO.File.Delete(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.name) & ".jpg")
                    ElseIf Img.Length < 129999 Then
                        Exit For
                    End If
                Next

                ' The temporary cover and its JPEG are removed only after LAME has embedded the
                ' JPEG.
                LameEncode(True)
                'ファイル削除
                IO.File.Delete(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & GV.name)
                IO.File.Delete(System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.name) & ".jpg")
            Else
                LameEncode(False)
            End If

        Else

            ' No archive matched, so the MP3 is encoded without cover art.
            LameEncode(False)

        End If

    End Sub

    ''' <summary>
    ''' Builds the LAME command: VBR quality -V from EncV, ReplayGain analysis off, and with
    ''' image=True the JPEG made in wv2lame is attached with --ti.
    ''' </summary>
    Sub LameEncode(ByVal image As Boolean)
        Dim LameOption As String
        Dim Lame As String

        '画像有の時
        If image = True Then
            LameOption = "--noreplaygain -V " & GV.EncV & " --ti """ & System.IO.Path.GetDirectoryName(GV.InputLame) & "\" & System.IO.Path.GetFileNameWithoutExtension(GV.name) & ".jpg" & """ """ & GV.Input & """ """ & GV.Output & """"
        Else
            '画像無の時
            LameOption = "--noreplaygain -V " & GV.EncV & " """ & GV.Input & """ """ & GV.Output & """"
            WriteLog("画像なしLAMEエンコード")
        End If

        ' lame.exe存在チェック
        Lame = FindFile(GV.AppPath, "lame.exe")
        ' FindFile's result is read three ways: Nothing means not found, "err" means the search
        ' failed, and anything else is the executable's path.
        If Lame = Nothing Then
            WriteLog("lame.exeが見つかりません")
            Environment.Exit(255)
        ElseIf Lame = "err" Then
            WriteLog("lame.exe検索でエラーが発生しました")
            Environment.Exit(255)
        Else
            WriteLog("LAMEエンコード中です・・・")
            If DosCP(Lame, LameOption, False) = False Then
                WriteLog("lame.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("LAMEエンコードが完了しました")
            End If
        End If

    End Sub

    ''' <summary>
    ''' The WavPack command is built in order: binary tags for cover and log, optional -e,
    ''' compression -h or -f, -y, the cue sheet tag, then the quoted input and output.
    ''' </summary>
    Sub WavPackEncode()
        Dim WvSelfx As String
        Dim WavPack As String

        '入力ファイル検索
        CueSheetRead()
        ' CueSheetRead runs before the command is built because it may change GV.Output;
        ' APEv2Check ends the run first if the attachments are too large.
        APEv2Check()

        Dim WavPackOption As String = ""

        'Wavpackオプション作成
        If Not GV.Cover = "" Then
            ' "@" makes WavPack read the tag value from the named file, so the image and the log
            ' are stored whole inside the archive.
            WavPackOption = WavPackOption & "--write-binary-tag ""Cover Art (Front)=@" & GV.Cover & """ "
        End If
        If Not GV.LogFile = "" Then
            WavPackOption = WavPackOption & "--write-binary-tag ""Log=@" & GV.LogFile & """ "
        End If
        ' IniWvExe "True" adds -e, which makes WavPack write a self-extracting file.
        If GV.IniWvExe = "True" Then
            WavPackOption += "-e "
        End If

        ' IniWvCmp "高" selects -h (high compression) and "低" selects -f (fast); any other value
        ' leaves WavPack's default.
        If GV.IniWvCmp = "高" Then
            WavPackOption += "-h "
        ElseIf GV.IniWvCmp = "低" Then
            WavPackOption += "-f "
        End If

        ' MSSDLだとタグエラーでるので
        WavPackOption += "-y "

        If Not GV.CueSheet = "" Then
            WavPackOption = WavPackOption & "-w ""cuesheet=@" & GV.CueSheet & """ "
        End If
        WavPackOption = WavPackOption & """" & GV.Input & """" & Strings.Space(1) & """" & GV.Output & """"

        ' WavPackコマンド表示
        WriteLog("コマンドラインオプション：" & WavPackOption)

        ' WavPackSFX用残しておく
        WvSelfx = FindFile(GV.AppPath, "wvselfx.exe")
        ' wvselfx.exe must be present beside the program, even though the command above does not
        ' name it.
        If WvSelfx = Nothing Then
            WriteLog("wvselfx.exeが見つかりません")
            Environment.Exit(255)
        End If

        ' Wavpack.exe存在チェック
        WavPack = FindFile(GV.AppPath, "wavpack.exe")
        If WavPack = Nothing Then
            WriteLog("wavpack.exeが見つかりません")
            Environment.Exit(255)
        ElseIf WavPack = "err" Then
            WriteLog("wavpack.exe検索でエラーが発生しました")
            Environment.Exit(255)
        Else
            WriteLog("WavPackエンコード中です・・・")
            If DosCP(WavPack, WavPackOption, True) = False Then
                WriteLog("wavpack.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("WavPackエンコードが完了しました")
            End If
        End If

    End Sub

    ''' <summary>
    ''' The FLAC command is built as -f, -5, the output via -o, optional cue sheet, picture and log
    ''' tags, and finally the input.
    ''' </summary>
    Sub FlacEncode()
        Dim Flac As String

        '入力ファイル検索
        CueSheetRead()
        APEv2Check()

        Dim ArguMent As String = ""

        '変換時のメッセージをBan、圧縮率指定
        ArguMent += "-f "

        '圧縮率5
        ArguMent += "-5 "
        ' -o sets the output path; FLAC otherwise names the output after the input.
        ArguMent = ArguMent & "-o """ & GV.Output & """" & Strings.Space(1)

        If Not GV.CueSheet = "" Then
            ArguMent = ArguMent & "--tag-from-file=""CUESHEET=" & GV.CueSheet & """" & Strings.Space(1)
        End If

        If Not GV.Cover = "" Then

            Dim Covertype As String = ""

            ' The image is opened only to read its real format, and it is disposed right away so
            ' the file is not held open when flac.exe reads it.
            If File.Exists(GV.Cover) Then

                Dim CoverImage As Image = Image.FromFile(Replace(GV.Cover, "\", Path.DirectorySeparatorChar))

                If CoverImage.RawFormat.Equals(ImageFormat.Bmp) Then
                    Covertype = "image/bmp"
                ElseIf CoverImage.RawFormat.Equals(ImageFormat.Jpeg) Then
                    Covertype = "image/jpg"
                ElseIf CoverImage.RawFormat.Equals(ImageFormat.Png) Then
                    Covertype = "image/png"
                Else
                    WriteLog("埋め込み画像の種類を特定できませんでした")
                End If
                CoverImage.Dispose()
            End If

            ' --picture uses FLAC's TYPE|MIME|DESCRIPTION|WxHxDEPTH|FILE form: type 3 is the front
            ' cover, the description is empty, and the size is always given as 500x500x32; an
            ' unknown format leaves the MIME field empty.
            ArguMent += "--picture=""3|" & Covertype & "||500x500x32|" & GV.Cover & """" & Strings.Space(1)

        End If

        If Not GV.LogFile = "" Then
            ' The log file is rewritten in place before flac.exe runs, because the tag option
            ' names only the path and the file is read when the tool runs.
            ArguMent = ArguMent & "--tag-from-file=""LOG=" & GV.LogFile & """" & Strings.Space(1)
            'flacのタグはすべてUTF-8となるので文字コード変換
            '文字コード判定
            Dim Fs1 As New IO.FileStream(GV.LogFile, IO.FileMode.Open, IO.FileAccess.Read)
            Dim Bytes1(CInt(Fs1.Length - 1)) As Byte
            Fs1.Read(Bytes1, 0, Bytes1.Length)
            Fs1.Close()
            ' GetCode picks the encoding from the raw bytes, and the bytes are then decoded with
            ' that encoding.
            Dim TargetCode As Encoding = GetCode(Bytes1)

            '変換後の情報
            Dim ConvArr As String = ""
            ConvArr = TargetCode.GetString(Bytes1)

            If TargetCode.EncodingName = "Unicode" Then
                ' For UTF-16 text the decoded string starts with the byte-order mark as its first
                ' character, so that character is dropped.
                ConvArr = Mid(ConvArr, 2)
            End If

            ' The text is saved back as code page 932 (Shift_JIS), overwriting the original log.
            Dim SW As New StreamWriter(GV.LogFile, False, System.Text.Encoding.GetEncoding(932))
            SW.Write(ConvArr)
            SW.Close()

        End If

        '入力ファイル
        ArguMent = ArguMent & """" & GV.Input & """"

        WriteLog("コマンドラインオプション：" & ArguMent)

        Flac = FindFile(GV.AppPath, "flac.exe")
        If Flac = Nothing Then
            WriteLog("flac.exeが見つかりません")
            Environment.Exit(255)
        ElseIf Flac = "err" Then
            WriteLog("flac.exe検索でエラーが発生しました")
            Environment.Exit(255)
        Else
            WriteLog("FLACエンコード中です・・・")
            If DosCP(Flac, ArguMent, True) = False Then
                WriteLog("flac.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("FLACエンコードが完了しました")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the first PERFORMER and the first TITLE in the cue sheet; outside EAC mode, when both
    ''' are present, the output is renamed to "Performer - Title".
    ''' </summary>
    Sub CueSheetRead()
        '余分情報読み込み
        Try
            If Not GV.CueSheet = "" Then

                Dim file As String = GV.CueSheet
                Dim enc As Encoding = Encoding.GetEncoding("shift_jis")
                Dim str = IO.File.ReadAllText(file, enc)

                Dim Index As Integer = str.IndexOf("PERFORMER """)
                Dim Index2 As Integer = 0
                Dim Per As String = ""
                If Not Index = -1 Then
                    ' `PERFORMER "` is 11 characters long, so the value starts at Index + 11 and
                    ' ends at the next quote followed by CRLF.
                    Index2 = str.IndexOf("""" & vbCrLf, Index + 11)
                    Per = str.Substring(Index + 11, Index2 - (Index + 11))
                    ReplaceFilename(Per)
                End If

                Index = str.IndexOf("TITLE """)
                Index2 = 0
                Dim tit As String = ""
                If Not Index = -1 Then
                    ' `TITLE "` is 7 characters long. Because this is the first match in the file,
                    ' the album title is taken when it comes before the track entries.
                    Index2 = str.IndexOf("""" & vbCrLf, Index + 7)
                    tit = str.Substring(Index + 7, Index2 - (Index + 7))
                    ReplaceFilename(tit)
                End If

                If Not GV.Mode = "eac" Then

                    ' If either value is missing, the output name from WvEncode or EacEncode is
                    ' kept.
                    If Per = "" Or tit = "" Then

                    ElseIf GV.IniSaveMode = "folder" Then

                        If GV.IniMode = "WavPack" Then
                            GV.Output = GV.IniFolder & Per & " - " & tit & ".wv"
                        ElseIf GV.IniMode = "FLAC" Then
                            GV.Output = GV.IniFolder & Per & " - " & tit & ".flac"
                        End If

                    Else

                        'アルバムアーティスト - アルバム名
                        If GV.IniMode = "WavPack" Then
                            ' Example: PERFORMER "Foo" and TITLE "Bar" in WavPack mode give CD\Foo
                            ' - Bar.wv.
                            GV.Output = GV.CD & Per & " - " & tit & ".wv"
                        ElseIf GV.IniMode = "FLAC" Then
                            GV.Output = GV.CD & Per & " - " & tit & ".flac"
                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            ' A parse or read failure is only logged, so encoding continues with the output name
            ' unchanged.
            WriteLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the run when the log and the cover together exceed 1024000 bytes; e.g. 600000 + 500000
    ''' = 1100000 exits with 255.
    ''' </summary>
    Sub APEv2Check()
        '添付ファイルチェック
        Dim FileSize1 As Integer = 0
        Dim FileSize2 As Integer = 0

        If Not GV.LogFile = "" Then
            Dim logFileInfo As New System.IO.FileInfo(GV.LogFile)
            FileSize1 = CInt(logFileInfo.Length)
        End If

        '画像ファイル
        If Not GV.Cover = "" Then
            Dim CoverFileInfo As New System.IO.FileInfo(GV.Cover)
            FileSize2 = CInt(CoverFileInfo.Length)
        End If

        'チェック添付ファイルが１ＭＢ以上の時
        If (FileSize1 + FileSize2) > 1024000 Then
            WriteLog("添付するファイルが１ＭＢを超えています。")
            Environment.Exit(255)
        End If

    End Sub

    Sub WavPackDecode(ByVal OnlyImage As Boolean)
        Dim WavPack As String
        Dim DecodeOp As String

        If OnlyImage = False Then
            ' Full decode: -y allows overwriting, -cc writes the cue sheet, and -xx writes the Log
            ' and Cover Art tags to files named after the output (%a), with the image keeping its
            ' stored extension (%e).
            DecodeOp = "-y -cc -xx ""Log=%a.log"" -xx ""Cover Art (Front)=%a.%e"" " & """" & GV.Input & """" & Strings.Space(1) & """" & GV.Output & """"
            GV.window = True
        Else
            ' Image-only run for wv2lame: decodes only up to the first second and saves the cover
            ' under the random GV.name.
            DecodeOp = "-y --until=+1 -xx ""Cover Art (Front)=""" & GV.name & """"" " & """" & GV.InputLame & """"
            GV.window = False
        End If

        'wvunpack.exe存在チェック
        WriteLog(DecodeOp)
        WavPack = FindFile(GV.AppPath, "wvunpack.exe")

        If WavPack = Nothing Then
            WriteLog("wvunpack.exeが見つかりません")
            Environment.Exit(255)
        ElseIf WavPack = "err" Then
            WriteLog("wvunpack.exe検索でエラーが発生しました")
            Environment.Exit(255)
        Else

            WriteLog("WavPackデコード中です・・・")
            ' GV.window, set above, is passed to DosCP: True for the full decode and False for the
            ' image-only run.
            If DosCP(WavPack, DecodeOp, GV.window) = False Then
                WriteLog("wvunpack.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("WavPackデコードが完了しました")
            End If
        End If
    End Sub

    ''' <summary>
    ''' With OnlyImage False this does a full decode: export the cover, export the tags to .cue and
    ''' .log, then decode the audio to WAV. With True it only exports the cover from InputLame for
    ''' wv2lame.
    ''' </summary>
    Sub FlacDecode(ByVal OnlyImage As Boolean)
        Dim Flac As String
        Dim BaseDir As String = ""
        Dim DecodeOp As String = ""

        If OnlyImage = False Then
            'システムで使っていないファイル名
            BaseDir = System.IO.Path.GetDirectoryName(GV.Output)
            ' The full decode makes its own random name for the temporary picture; the image-only
            ' path reuses the one wv2lame set.
            GV.name = Path.GetRandomFileName()
        Else
            BaseDir = System.IO.Path.GetDirectoryName(GV.InputLame)
        End If

        'ファイル名後処理
        If Not Strings.Right(BaseDir, 1) = "\" Then
            BaseDir = BaseDir + "\"
        End If

        'オリジナル画像抽出オプション
        If OnlyImage = False Then
            ' metaflac writes the embedded picture to BaseDir plus GV.name; this fails if the file
            ' has no picture, which then ends the run.
            DecodeOp = "--export-picture-to=""" & BaseDir & GV.name & """" & Strings.Space(1) & """" & GV.Input & """"
        Else
            DecodeOp = "--export-picture-to=""" & BaseDir & GV.name & """" & Strings.Space(1) & """" & GV.InputLame & """"
        End If

        WriteLog(DecodeOp)
        Flac = FindFile(GV.AppPath, "metaflac.exe")

        If Flac = Nothing Then
            WriteLog("metaflac.exeが見つかりません")
            Environment.Exit(255)
        ElseIf Flac = "err" Then
            WriteLog("metaflac.exe検索でエラーが発生しました")
            Environment.Exit(255)
        Else
            WriteLog("Flacデコード中です・・・")
            If DosCP(Flac, DecodeOp, GV.window) = False Then
                WriteLog("metaflac.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("Flacデコードが完了しました")
            End If
        End If

        '生成画像ファイル
        If OnlyImage = False Then

            If File.Exists(BaseDir & GV.name) Then

                Dim srcFile As String = BaseDir & GV.name
                Dim Covertype As String = ""
                Dim Eimage As Image = Image.FromFile(Replace(srcFile, "\", Path.DirectorySeparatorChar))

                If Eimage.RawFormat.Equals(ImageFormat.Bmp) Then
                    Covertype = ".bmp"
                ElseIf Eimage.RawFormat.Equals(ImageFormat.Jpeg) Then
                    Covertype = ".jpg"
                ElseIf Eimage.RawFormat.Equals(ImageFormat.Png) Then
                    Covertype = ".png"
                Else
                    WriteLog("埋め込み画像の種類を特定できませんでした")
                End If
                Eimage.Dispose()

                ' The picture is renamed by copying it to the output's base name plus the detected
                ' extension, e.g. out.jpg, and the temporary file is then deleted.
                IO.File.Copy(BaseDir & GV.name, BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & Covertype, True)
                IO.File.Delete(BaseDir & GV.name)

            End If

            ' タグ書き出しオプション
            DecodeOp = "--export-tags-to=""" & BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt""" & Strings.Space(1) & """" & GV.Input & """"
            WriteLog(DecodeOp)
            If DosCP(Flac, DecodeOp, GV.window) = False Then
                WriteLog("metaflac.exe実行中にエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("Flacデコードが完了しました")
            End If

            ' タグ書き出しファイル 読み込み
            Dim Fs1 As New IO.FileStream(BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt", IO.FileMode.Open, IO.FileAccess.Read)
            ' An empty export means the file has no tags, so the text file is simply removed.
            If Fs1.Length = 0 Then
                '0Kbタグがない
                Fs1.Close()
                IO.File.Delete(BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt")
            Else

                '連続したCR(0x0D 0x0D)を削除
                Dim Bytes1(CInt(Fs1.Length - 1)) As Byte
                Fs1.Read(Bytes1, 0, Bytes1.Length)

                Dim ByteSize As Integer
                Dim ConvArr() As Byte = {}
                Dim pos As Long = 0

                ' Drops the first byte of each CR CR pair, so 0D 0D 0A becomes 0D 0A and the
                ' Shift_JIS text below reads with single line breaks.
                For pos = 0 To Fs1.Length - 2
                    If Bytes1(pos) = &HD And Bytes1(pos + 1) = &HD Then

                    Else
                        ReDim Preserve ConvArr(ByteSize)
                        ConvArr(ByteSize) = Bytes1(pos)  ' コピー元１バイトを取り出す
                        ByteSize = ByteSize + 1
                    End If
                Next
                Fs1.Close()

                Dim fs As New IO.FileStream(BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt", IO.FileMode.Create, IO.FileAccess.Write)
                fs.Write(ConvArr, 0, ConvArr.Length)
                fs.Close()

                Dim file As String = BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt"
                Dim enc As Encoding = Encoding.GetEncoding("shift_jis")
                Dim str = IO.File.ReadAllText(file, enc)

                '書き出し
                Dim cuesheet As String = ""
                Dim log As String = ""

                ' Each tag starts a line with its name and "=", in any order among other tags. Its
                ' value runs up to the line break before the next tag, which is left out.
                For Each tag As String In RegularExpressions.Regex.Split(str, "\n(?=\w+=)")
                    ' The tag names are cut off by their lengths: "CUESHEET=" is 9 characters and
                    ' "LOG=" is 4.
                    If tag.StartsWith("CUESHEET=") Then cuesheet = tag.Substring(9)
                    If tag.StartsWith("LOG=") Then log = tag.Substring(4)
                Next

                If Not cuesheet = "" Then
                    Dim cuefile As String = BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".cue"
                    ' The .cue and the .log are written beside the output, named after it, using
                    ' Shift_JIS like the rest of this module.
                    IO.File.WriteAllText(cuefile, cuesheet, enc)
                End If

                If Not log = "" Then
                    Dim logfile As String = BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".log"
                    IO.File.WriteAllText(logfile, log, enc)
                End If

                'コメント抽出ファイル削除
                IO.File.Delete(BaseDir & System.IO.Path.GetFileNameWithoutExtension(GV.Output) & ".txt")

            End If

            '       通常WAV生成
            DecodeOp = "-d -f "

            ' -d decodes and -f overwrites an existing WAV at the output path.
            DecodeOp = DecodeOp & "-o """ & GV.Output & """" & Strings.Space(1)

            '入力ファイル
            DecodeOp = DecodeOp & """" & GV.Input & """"

            WriteLog(DecodeOp)
            'FlacEncodeとデコード画像ファイルを消すため
            GV.window = True
            Flac = FindFile(GV.AppPath, "flac.exe")

            If Flac = Nothing Then
                WriteLog("flac.exeが見つかりません")
                Environment.Exit(255)
            ElseIf Flac = "err" Then
                WriteLog("flac.exe検索でエラーが発生しました")
                Environment.Exit(255)
            Else
                WriteLog("Flacデコード中です・・・")
                If DosCP(Flac, DecodeOp, GV.window) = False Then
                    WriteLog("flac.exe実行中にエラーが発生しました")
                    Environment.Exit(255)
                Else
                    WriteLog("Flacデコードが完了しました")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Every message goes to the console and is appended to GV.filePath with a "yyyy/MM/dd
    ''' HH:mm:ss" timestamp.
    ''' </summary>
    Sub WriteLog(ByVal msg As String)
        Console.WriteLine(msg)
        ' ログメッセージ
        Try
            ' Failures to write the log file are ignored, so a locked or missing log never ends
            ' the run.
            IO.File.AppendAllText(GV.filePath, Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " " + msg + vbCrLf, GV.enc)
        Catch ex As Exception

        End Try
    End Sub

End Module
