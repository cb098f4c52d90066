''' <summary>
''' Shared helpers for the program. They read and write INI values in the file named by GV.IniFile
''' through the Win32 profile API, search folders for files, start external programs and wait for
''' them, split the process command line into arguments, and make strings usable as file names. They
''' also re-save images as JPEG and guess the text encoding of a byte array. SearchStrFile depends
''' on GetAllFiles to collect candidates, and SaveImage depends on GetEncoderInfo for the JPEG
''' codec.
''' </summary>
Module CF

    '---スプリッタバー設定
    Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer

    'ini
    Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" (ByVal lpAppName As String, _
        ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer


    ' Text that can be non-ASCII (values, the file's path) is marshaled as a plain string: without
    ' MarshalAs, Declare copies each String back (VBByRefStr), which Mono fails on multi-byte text.
    Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
    (ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As System.Text.StringBuilder, _
     ByVal nSize As Integer, _
     <MarshalAs(UnmanagedType.LPTStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Binds the ANSI entry point, and the LPStr attributes match it, so the value and path are
    ''' converted to the system code page before they reach the file.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
        Alias "WritePrivateProfileStringA" _
        (ByVal lpAppName As String, _
         ByVal lpKeyName As String, _
         <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, _
         <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    'str:ファイル名に合う文字列を抽出
    'toponly:フォルダ直下のみ探す場合、true
    'str:ファイル名（拡張子の前まで）
    'extension:拡張子（.*）
    Public Function SearchStrFile(ByVal folder As String, ByVal toponly As Boolean, ByVal str As String, ByVal [extension] As String) As String
        ' Only the first space-separated word builds the wildcard; the remaining words only rank
        ' the results. For example, str "abc def" with extension ".txt" searches "*abc*.txt".
        Dim splitStr As Array = Split(str, " ")  '文字列を分割
        'データをArrayListに追加する
        Dim list As ArrayList = New ArrayList

        'フォルダからファイルを取得する
        '検索するパターンを指定（拡張子付ファイル）
        GetAllFiles(folder, toponly, "*" & splitStr(0) & "*" & [extension], list)

        If list.Count = 0 Then Return ""
        If list.Count = 1 Then Return list.Item(0)
        ' Each candidate is scored by how many words appear in order, with each search starting
        ' just past the previous match. For path "C:\x\abc_def.txt", "abc" is at 5 (v=1, vc=6) and
        ' "def" is at 9 (v=2).
        If list.Count > 1 Then
            Dim v As Integer = 0    '一致する文字数
            Dim vc As Integer = 0
            Dim vb As Integer = 0   '一番近い数値
            Dim vstr As String = ""  '一番近いもの
            Dim i, j As Integer
            For i = 0 To list.Count - 1
                v = 0
                vc = 0
                For j = 0 To splitStr.Length - 1
                    'ある文字列がどこに存在するかを返す
                    If list(i).IndexOf(splitStr(j), vc) > 0 Then
                        v += 1
                        vc = list(i).IndexOf(splitStr(j), vc) + 1
                    End If
                Next

                ' The comparison is strict, so on a tie the earlier file in the list wins, and if
                ' every score is 0 the result stays "".
                If v > vb Then
                    vb = v
                    vstr = list.Item(i)
                End If
            Next
            Return vstr
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Any failure from File.Delete (a locked file, missing permission, a bad path) is reported as
    ''' False instead of being thrown.
    ''' </summary>
    Public Function DeleteFile(ByVal FileName As String) As Boolean
        Try
            System.IO.File.Delete(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '----簡易版ファイル検索
    Public Function FindFile(ByVal Folder As String, ByVal Filename As String) As String
        Try
            Dim list As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            ' Looks through all subfolders for files matching the Filename wildcard and returns
            ' the first path found. It returns Nothing when there is none and the literal "err" on
            ' any exception, so callers must check for both.
            list = My.Computer.FileSystem.FindInFiles(Folder, _
                       "", False, FileIO.SearchOption.SearchAllSubDirectories, Filename)
            If list.Count = 0 Then Return Nothing
            Return list.Item(0)
        Catch ex As Exception
            Return "err"
        End Try
    End Function


    'Appの繰り返し起動を防止する
    Public Function AppStart() As Boolean
        Try
            ' The current process counts itself, so a count above 1 means another process with the
            ' same name is already running. A failure in the lookup also blocks startup.
            If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    '外部プログラムを起動して終了を待つ
    Public Function DosCP(ByVal ExeFile As String, ByVal Command As String, ByVal Window As Boolean) As Boolean
        ' WaitForExit blocks the caller until the child process ends. A missing executable or any
        ' other start error makes the function return False.
        Try
            'DOS窓を表示しない
            Dim PS As New Process
            PS.StartInfo.FileName = ExeFile
            PS.StartInfo.Arguments = Command
            ' Shell execution is used only when a window is wanted; otherwise CreateNoWindow
            ' requires UseShellExecute to be False to take effect.
            If Window = True Then
                PS.StartInfo.UseShellExecute = True
                PS.StartInfo.CreateNoWindow = False
            Else
                PS.StartInfo.UseShellExecute = False
                PS.StartInfo.CreateNoWindow = True
            End If
            PS.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            PS.Start()
            PS.WaitForExit()
            PS.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '空白で区切っているコマンドをスペースで区切り文字列全体を分ける
    '""で囲っている場合空白区切りが無視される
    '①""を含めた文字列を取得
    '②""を取り除く
    '③スペースなどで分割する
    Public Function GetCommand(ByRef CommandLineAr As ArrayList) As Boolean
        ' Tokens are appended to the caller's list without clearing it first. True is returned
        ' even when no arguments follow the program path.
        Try
            ' Environment.CommandLine still contains the program path, so the first token is
            ' dropped through PastProgramPath.
            Dim CommandLine As String = Environment.CommandLine ' CommandLine取得

            Dim CLstr As String = ""    ''CommandLineの文字列がはいる
            Dim InQuote As Boolean = False
            Dim PastProgramPath As Boolean = False

            ' For example, "C:\app.exe" "a b" c yields the tokens C:\app.exe (dropped), a b and c.
            ' Each space outside quotes, and also the last character, closes the current token.
            For i As Integer = 0 To CommandLine.Length - 1
                CLstr &= CommandLine(i)
                ' Quotes toggle InQuote, so spaces inside a quoted section do not end a token.
                If CommandLine(i) = ControlChars.Quote And Not InQuote Then
                    '「"」があった場合InQuoteをON
                    InQuote = True
                Else
                    If CommandLine(i) = ControlChars.Quote And InQuote Then
                        'InQuoteがTRUEで「"」があった場合
                        InQuote = False       'InQuoteをOFF
                    End If
                End If

                'CCを取得
                'CLstrの末端にくればCCの最後文字
                If (CommandLine(i) = " " And Not InQuote) Or i = CommandLine.Length - 1 Then
                    CLstr = CLstr.Trim()
                    CLstr = CLstr.Trim(ControlChars.Quote)
                    If PastProgramPath = True Then
                        If CLstr <> "" Then CommandLineAr.Add(CLstr)
                    End If
                    CLstr = ""
                    ' Set after the first token closes, so only the program path is ever
                    ' discarded.
                    PastProgramPath = True
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    '-------------------------------------------------------------------------
    'サブフォルダ内のファイル一覧を取得する
    'foloder: ルートフォルダのパス
    'TopOnly: ルート フォルダのサブフォルダを検索するときはFalseで、
    '         ルート フォルダだけを検索するときはTrue
    '---------------------------------------------------------------------------
    Public Sub GetAllFiles( _
        ByVal folder As String, _
        ByVal TopOnly As Boolean, _
        ByVal searchPattern As String, _
        ByRef files As ArrayList)
        'フォルダの中のファイルを取得する
        'GetFiles()のパラメータは、（サーチ対象のフォルダ、サーチパターン）
        '（例："1*"→"1"で始まるファイル名を対象とする）
        Dim fs As String() = _
            System.IO.Directory.GetFiles(folder, searchPattern)
        'ファイル一覧を作成
        files.AddRange(fs)

        ' The files of each folder are added before those of its subfolders. An exception in a
        ' subfolder is swallowed so the rest of the walk continues, but an exception for the root
        ' folder reaches the caller.
        If Not TopOnly Then
            Dim ds As String() = System.IO.Directory.GetDirectories(folder)
            For Each d As String In ds
                Try
                    'サブフォルダも取得する
                    GetAllFiles(d, False, searchPattern, files)
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the caller's string in place. Each character reserved in Windows file names becomes
    ''' its full-width form, except the double quote, which becomes a space.
    ''' </summary>
    Public Function ReplaceFilename(ByRef str As String) As Boolean
        Try
            str = Replace(str, "\", "￥")
            str = Replace(str, "/", "／")
            str = Replace(str, ":", "：")
            str = Replace(str, "*", "＊")
            str = Replace(str, "?", "？")
            str = Replace(str, """", " ")
            str = Replace(str, "<", "＜")
            str = Replace(str, ">", "＞")
            str = Replace(str, "|", "｜")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '禁則文字を空白に
    Public Function ReplaceFilenameSP(ByRef str As String) As Boolean
        Try
            str = Replace(str, "\", " ")
            str = Replace(str, "/", " ")
            str = Replace(str, ":", " ")
            str = Replace(str, "*", " ")
            str = Replace(str, "?", " ")
            str = Replace(str, """", " ")
            str = Replace(str, "<", " ")
            str = Replace(str, ">", " ")
            str = Replace(str, "|", " ")
            ' Also turns the full-width space into an ASCII space, so the result contains only one
            ' kind of blank.
            str = Replace(str, "　", " ")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'png jpeg gif 画像圧縮 web表示用 大きい写真をジェペグ圧縮 品質落とす
    'GDI+を使った場合の、JPEG品質を指定して画像保存，画像が透過色同士の場合劣化が激しい
    'fileName：fileNameは上書きするので気をつけて
    'quality：90くらいを推奨
    Public Sub SaveImage(ByVal fileName As String, ByVal quality As Integer)
        ' GDI+ takes no "\" in a path on Mono (MONO_IOMAP does not reach it).
        fileName = Replace(fileName, "\", System.IO.Path.DirectorySeparatorChar)
        Dim src As New Bitmap(fileName)
        ' Copying into a second bitmap and disposing the one loaded from disk releases GDI+'s lock
        ' on the file, so the save below can overwrite the same path.
        Dim bmp As New Bitmap(src)
        src.Dispose()

        '保存用のパラメータオブジェクトの作成
        Dim ePara As New System.Drawing.Imaging.EncoderParameters(1)

        'ePara.Param(0)の設定
        Dim eQuality As New System.Drawing.Imaging.EncoderParameter(
            System.Drawing.Imaging.Encoder.Quality, CLng(quality))
        ePara.Param(0) = eQuality

        'jpeg用のImageCodecInfoオブジェクトの作成
        Dim ici As System.Drawing.Imaging.ImageCodecInfo
        ici = GetEncoderInfo("image/jpeg")

        '拡張子を含めた保存ファイル名を取得します
        Dim SaveFileName As String
        Dim cutStr As String
        ' The codec's first listed extension decides the output extension. If that entry is
        ' "*.JPG", the result is ".jpg", so "a.png" is written as a new "a.jpg" and "a.jpg" is
        ' overwritten.
        cutStr = ici.FilenameExtension.Split(";"c)(0)
        SaveFileName = System.IO.Path.GetExtension(cutStr).ToLower()

        '拡張子を決定します
        SaveFileName = System.IO.Path.ChangeExtension(fileName, SaveFileName)

        'jpegファイルとして保存します
        Try
            ' The Finally block disposes the bitmap even when the save throws, and the exception
            ' still propagates to the caller.
            bmp.Save(SaveFileName, ici, ePara)
        Finally
            bmp.Dispose()
        End Try
    End Sub

    'GDI+
    'mineTypeに該当するImageCodecInfoオブジェクトを返します
    '該当するものが見つからない場合は、Nothingを返します
    Public Function GetEncoderInfo(ByVal mimeType As String) _
        As System.Drawing.Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encs As System.Drawing.Imaging.ImageCodecInfo()
        encs = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        ' Returns the first encoder whose MIME type matches exactly, or Nothing when none does.
        For j = 0 To encs.Length - 1
            If encs(j).MimeType = mimeType Then
                Return encs(j)
            End If
        Next j
        Return Nothing
    End Function

    '======================================
    'Name : ReadINI
    '　Input: 1=タイトル
    '　　　　: 2=サブタイトル
    '　Output:なし
    '　Return:書込まれた値
    '======================================
    Public Function ReadINI(ByVal Title As String, ByVal SubTitle As String) As String
        Dim Buff As New System.Text.StringBuilder
        'バッファ確保
        Buff.Capacity = 256
        ' An empty default means a missing section or key reads as "". The API stores at most
        ' Capacity-1 characters, so longer values come back cut off.
        GetPrivateProfileString(Title, SubTitle, "", Buff, Buff.Capacity, GV.IniFile)

        Return Buff.ToString()
    End Function

    '======================================
    'Name : WriteINI
    '　Input: 1=書込む値
    '　　　　: 2=タイトル
    '　　　　: 3=サブタイトル
    '　Output:なし
    '　Return:なし
    '　備考: iniファイルがなければ自動作成
    '======================================
    Public Sub WriteINI(ByVal Value As String, ByVal Title As String, ByVal Subtitle As String)
        ' The arguments are reordered here: the value comes first in this method but third in the
        ' API call.
        WritePrivateProfileString(Title, Subtitle, Value, GV.IniFile)
    End Sub

    '文字コード自動判別
    Public Function GetCode(ByVal bytes As Byte()) As System.Text.Encoding
        Dim byte1 As Byte, byte2 As Byte, byte3 As Byte, byte4 As Byte
        Dim SjisCount As Integer, EucCount As Integer, UTF8Count As Integer
        Dim i As Integer, MaxBytes As Integer = bytes.Length
        'UniCodeかどうか？
        Dim IsNormal As Boolean = False
        For i = 0 To MaxBytes - 1
            byte1 = bytes(i)
            ' Any byte from 0 to 6, 127 or 255 marks the data as binary-like. A zero byte followed
            ' by a byte of 127 or less returns UTF-16 at once; otherwise the later check returns
            ' Nothing.
            If (0 <= byte1 AndAlso byte1 <= 6) OrElse _
                byte1 = 127 OrElse byte1 = 255 Then
                IsNormal = True
                If byte1 = 0 AndAlso _
                    i < MaxBytes - 1 AndAlso bytes(i + 1) <= 127 Then
                    Return System.Text.Encoding.Unicode
                End If
            End If
        Next i
        If IsNormal Then Return Nothing

        'エスケープシーケンス
        Dim IsAscii As Boolean = True
        For i = 0 To MaxBytes - 1
            byte1 = bytes(i)
            ' If there is no escape byte and no byte of 0x80 or above, the text is plain ASCII and
            ' the multi-byte checks are skipped.
            If byte1 = &H1B OrElse (&H80 <= byte1 AndAlso byte1 <= &HFF) Then
                IsAscii = False
                Exit For
            End If
        Next i
        If IsAscii = True Then
            Return System.Text.Encoding.ASCII
        End If
        ' Stops at MaxBytes-3 so that i+2 stays in range. The four- and six-byte sequences check
        ' i+3 and i+5 against the length before reading them.
        For i = 0 To MaxBytes - 3
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            byte3 = bytes(i + 2)

            ' Each recognised escape sequence starting with 0x1B returns code page 50220
            ' immediately, without the distribution counting below.
            If byte1 = &H1B Then
                If byte2 = &H24 AndAlso byte3 = &H40 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf byte2 = &H24 AndAlso byte3 = &H42 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf byte2 = &H28 AndAlso (byte3 = &H42 OrElse _
                    byte3 = &H4A) Then
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf byte2 = &H28 AndAlso byte3 = &H49 Then
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
                If i < MaxBytes - 3 Then
                    byte4 = bytes(i + 3)
                    If byte2 = &H24 AndAlso byte3 = &H28 AndAlso byte4 = &H44 Then
                        Return System.Text.Encoding.GetEncoding(50220)
                    End If
                    If i < MaxBytes - 5 AndAlso byte2 = &H26 AndAlso byte3 = &H40 AndAlso byte4 = &H1B AndAlso bytes(i + 4) = &H24 AndAlso bytes(i + 5) = &H42 Then
                        Return System.Text.Encoding.GetEncoding(50220)
                    End If
                End If
            End If
        Next i
        'SJIS、EUC-JP、UTF-8 分布調査
        SjisCount = 0
        EucCount = 0
        UTF8Count = 0
        For i = 0 To MaxBytes - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            'SJIS
            If (&H81 <= byte1 AndAlso byte1 <= &H9F) OrElse _
                (&HE0 <= byte1 AndAlso byte1 <= &HFC) Then
                If (&H40 <= byte2 AndAlso byte2 <= &H7E) OrElse _
                    (&H80 <= byte2 AndAlso byte2 <= &HFC) Then
                    ' Adding to i inside the For loop skips the trail byte of a matched pair. For
                    ' example, bytes 82 A0 add 2 here, fail every EUC and UTF-8 test, and so
                    ' select SJIS.
                    SjisCount += 2
                    i += 1
                End If
            End If
        Next i
        For i = 0 To MaxBytes - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            'EUC
            If (&HA1 <= byte1 AndAlso byte1 <= &HFE) AndAlso _
                (&HA1 <= byte2 AndAlso byte2 <= &HFE) Then
                EucCount += 2
                i += 1
            ElseIf byte1 = &H8E AndAlso (&HA1 <= byte2 AndAlso _
                byte2 <= &HDF) Then
                ' The three counters are filled by separate passes, so the same byte can be
                ' counted for more than one encoding.
                EucCount += 2
                i += 1
            ElseIf i < MaxBytes - 2 Then
                byte3 = bytes(i + 2)
                If byte1 = &H8F AndAlso (&HA1 <= byte2 AndAlso byte2 <= &HFE) AndAlso _
                    (&HA1 <= byte3 AndAlso byte3 <= &HFE) Then
                    EucCount += 3
                    i += 2
                End If
            End If
        Next i
        For i = 0 To MaxBytes - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            'UTF8
            If (&HC0 <= byte1 AndAlso byte1 <= &HDF) AndAlso _
                (&H80 <= byte2 AndAlso byte2 <= &HBF) Then
                UTF8Count += 2
                i += 1
            ElseIf i < MaxBytes - 2 Then
                byte3 = bytes(i + 2)
                If (&HE0 <= byte1 AndAlso byte1 <= &HEF) AndAlso (&H80 <= byte2 AndAlso byte2 <= &HBF) AndAlso _
                    (&H80 <= byte3 AndAlso byte3 <= &HBF) Then
                    UTF8Count += 3
                    ' A three-byte match adds 3 and skips its two continuation bytes, the same way
                    ' the two-byte cases skip one.
                    i += 2
                End If
            End If
        Next i
        '結果を返す
        Debug.WriteLine(String.Format("sjis = {0}, euc = {1}, utf8 = {2}", SjisCount, EucCount, UTF8Count))
        ' An encoding is chosen only if its count is strictly greater than both others. A tie, or
        ' all counts at 0, returns Nothing.
        If EucCount > SjisCount AndAlso EucCount > UTF8Count Then
            'EUC-JP
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf SjisCount > EucCount AndAlso SjisCount > UTF8Count Then
            'SJIS
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf UTF8Count > EucCount AndAlso UTF8Count > SjisCount Then
            'UTF-8
            Return System.Text.Encoding.UTF8
        End If

        Return Nothing
    End Function

End Module
