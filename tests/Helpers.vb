<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as users do, through stubs/start, and makes the files it works on.
''' </summary>
Module Helpers
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly ProgramDir As String = Path.Combine(Root, "src/bin/Debug/net48")
    Public ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("shift_jis")

    ''' <summary>Runs stubs/start in workDir with the arguments, each quoted; returns the exit code.</summary>
    Public Function RunStart(ByVal workDir As String, ByVal ParamArray args() As String) As Integer
        File.Delete(Path.Combine(ProgramDir, "easywavpack.log"))
        Dim psi As New ProcessStartInfo(Path.Combine(Root, "stubs/start"), String.Join(" ", args.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.WorkingDirectory = workDir
        Using p As Process = Process.Start(psi)
            ' A message box from the program would wait for a click forever.
            If Not p.WaitForExit(60000) Then p.Kill()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Public Function ProgramLog() As String
        Return File.ReadAllText(Path.Combine(ProgramDir, "easywavpack.log"), ShiftJis)
    End Function

    ''' <summary>Runs one of Debian's tools; returns what it printed.</summary>
    Public Function Tool(ByVal exe As String, ByVal args As String) As String
        Dim psi As New ProcessStartInfo(exe, args)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ewp-" & Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Const CueText As String = "PERFORMER ""Artist""" & vbCrLf & "TITLE ""Album""" & vbCrLf & "FILE ""CDImage.wav"" WAVE" & vbCrLf & "  TRACK 01 AUDIO" & vbCrLf & "    INDEX 01 00:00:00" & vbCrLf
    Public Const LogText As String = "リッピングログ" & vbCrLf & "Range status and errors" & vbCrLf

    ''' <summary>A rip in folder: CDImage.wav, its cue sheet (CRLF), its log (Shift_JIS) and cover.png.</summary>
    Public Sub MakeAlbum(ByVal folder As String)
        MakeWav(Path.Combine(folder, "CDImage.wav"))
        File.WriteAllText(Path.Combine(folder, "CDImage.cue"), CueText, ShiftJis)
        File.WriteAllText(Path.Combine(folder, "CDImage.log"), LogText, ShiftJis)
        MakeCover(Path.Combine(folder, "cover.png"), 64)
    End Sub

    ''' <summary>One second of 16-bit stereo silence.</summary>
    Public Sub MakeWav(ByVal fileName As String)
        Dim pcm(44100 * 4 - 1) As Byte
        Using w As New BinaryWriter(File.Create(fileName))
            w.Write(Encoding.ASCII.GetBytes("RIFF"))
            w.Write(36 + pcm.Length)
            w.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
            w.Write(16)
            w.Write(CShort(1))
            w.Write(CShort(2))
            w.Write(44100)
            w.Write(44100 * 4)
            w.Write(CShort(4))
            w.Write(CShort(16))
            w.Write(Encoding.ASCII.GetBytes("data"))
            w.Write(pcm.Length)
            w.Write(pcm)
        End Using
    End Sub

    ''' <summary>A PNG of random pixels, which compresses badly.</summary>
    Public Sub MakeCover(ByVal fileName As String, ByVal size As Integer)
        Dim rnd As New Random(1)
        Using bmp As New Bitmap(size, size)
            For x As Integer = 0 To size - 1
                For y As Integer = 0 To size - 1
                    bmp.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
                Next
            Next
            bmp.Save(fileName, Imaging.ImageFormat.Png)
        End Using
    End Sub
End Module
