''' <summary>Each job through the start command on a new rip; the outputs are checked, not the exit code.</summary>
Public Class ConversionTests
    Implements IDisposable

    Private ReadOnly IniFile As String = Path.Combine(ProgramDir, "easywavpack.ini")
    ''' <summary>
    ''' Holds the INI file's bytes from before the test, or Nothing if there was none, so Dispose
    ''' can put the file back exactly.
    ''' </summary>
    Private ReadOnly savedIni As Byte()
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temp folder with a
    ''' fresh rip in it.
    ''' </summary>
    Private ReadOnly folder As String = NewFolder()

    Public Sub New()
        If File.Exists(IniFile) Then savedIni = File.ReadAllBytes(IniFile)
        ' With no INI the program runs on its defaults unless a test writes one: WavPack output,
        ' saved next to the input.
        File.Delete(IniFile)
        MakeAlbum(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If savedIni Is Nothing Then File.Delete(IniFile) Else File.WriteAllBytes(IniFile, savedIni)
        Directory.Delete(folder, True)
    End Sub

    Private Function InFolder(ByVal name As String) As String
        ' Wraps the path in quotes so it stays one argument when pasted into a tool's command
        ' line.
        Return """" & Path.Combine(folder, name) & """"
    End Function

    Private Function Read(ByVal name As String) As String
        ' Shift_JIS is the encoding MakeAlbum wrote the cue and log in, so text that round-trips
        ' unchanged compares equal to CueText and LogText.
        Return File.ReadAllText(Path.Combine(folder, name), ShiftJis)
    End Function

    Private Sub AssertWavPackTags(ByVal wv As String)
        ' wvunpack -ss prints the file's tags; the checks require the cue sheet, the log and the
        ' front cover to be embedded under these names.
        Dim tags As String = Tool("wvunpack", "-ss " & wv)
        Assert.Contains("cuesheet:", tags)
        Assert.Contains("Log:", tags)
        Assert.Contains("Cover Art (Front):", tags)
    End Sub

    <Fact>
    Public Sub WavBecomesWavPackNamedFromItsCueSheet()
        ' The output name comes from the cue sheet's PERFORMER and TITLE ("Artist", "Album"), not
        ' from the input's name.
        RunStart(folder, Path.Combine(folder, "CDImage.wav"))
        AssertWavPackTags(InFolder("Artist - Album.wv"))
    End Sub

    <Fact>
    Public Sub WavBecomesFlacInTheSaveFolder()
        Dim out As String = NewFolder()
        ' Uses the same sections and keys that the Setting dialog writes, switching to FLAC and to
        ' saving in out.
        File.WriteAllText(IniFile, "[Encode]" & vbCrLf & "Mode=FLAC" & vbCrLf & "[Save]" & vbCrLf & "Mode=folder" & vbCrLf & "Folder=" & out & vbCrLf)
        RunStart(folder, Path.Combine(folder, "CDImage.wav"))
        Dim list As String = Tool("metaflac", "--list """ & Path.Combine(out, "Artist - Album.flac") & """")
        ' metaflac lists the cue sheet as a CUESHEET comment starting with its first line, the log
        ' as a LOG comment and the cover as a front-cover picture block.
        Assert.Contains("CUESHEET=PERFORMER", list)
        Assert.Contains("LOG=リッピングログ", list)
        Assert.Contains("Cover (front)", list)
    End Sub

    <Fact>
    Public Sub WavPackBecomesWavWithCueLogAndCover()
        ' Builds a WavPack carrying the same three tags the program embeds; the @ makes wavpack
        ' read each tag's value from the named file.
        Tool("wavpack", "-q -y -w ""cuesheet=@" & Path.Combine(folder, "CDImage.cue") & """ --write-binary-tag ""Log=@" & Path.Combine(folder, "CDImage.log") &
             """ --write-binary-tag ""Cover Art (Front)=@" & Path.Combine(folder, "cover.png") & """ " & InFolder("CDImage.wav") & " -o " & InFolder("Album.wv"))
        RunStart(folder, Path.Combine(folder, "Album.wv"))
        Assert.True(File.Exists(Path.Combine(folder, "Album.wav")))
        ' The outputs take the input's base name, and the cue's FILE line is rewritten from
        ' CDImage.wav to Album.wav while the rest stays byte for byte.
        Assert.Equal(CueText.Replace("CDImage.wav", "Album.wav"), Read("Album.cue"))
        Assert.Equal(LogText, Read("Album.log"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(folder, "cover.png")), File.ReadAllBytes(Path.Combine(folder, "Album.png")))
    End Sub

    <Fact>
    Public Sub FlacBecomesWavWithPictureCueAndLog()
        ' WriteAllText without an encoding writes UTF-8, yet Album.log is compared below as
        ' Shift_JIS, so the log must come back re-encoded.
        File.WriteAllText(Path.Combine(folder, "log.txt"), LogText)
        Tool("flac", "-s -f --tag-from-file=""CUESHEET=" & Path.Combine(folder, "CDImage.cue") & """ --tag-from-file=""LOG=" & Path.Combine(folder, "log.txt") &
             """ --picture=" & InFolder("cover.png") & " -o " & InFolder("Album.flac") & " " & InFolder("CDImage.wav"))
        RunStart(folder, Path.Combine(folder, "Album.flac"))
        Assert.True(File.Exists(Path.Combine(folder, "Album.wav")))
        Assert.True(File.Exists(Path.Combine(folder, "Album.png")))
        Assert.Equal(CueText.Replace("CDImage.wav", "Album.wav"), Read("Album.cue"))
        Assert.Equal(LogText, Read("Album.log"))
    End Sub

    <Fact>
    Public Sub FlacWithOnlyACueSheetGivesNoLog()
        Tool("flac", "-s -f --tag-from-file=""CUESHEET=" & Path.Combine(folder, "CDImage.cue") & """ -o " & InFolder("Album.flac") & " " & InFolder("CDImage.wav"))
        RunStart(folder, Path.Combine(folder, "Album.flac"))
        ' A cue sheet is still extracted without a log; StartsWith is enough because the FILE line
        ' further down is rewritten.
        Assert.StartsWith("PERFORMER ""Artist""" & vbCrLf, Read("Album.cue"))
        Assert.False(File.Exists(Path.Combine(folder, "Album.log")))
    End Sub

    <Fact>
    Public Sub FlacTagsAreFoundAmongOtherTagsInAnyOrder()
        File.WriteAllText(Path.Combine(folder, "log.txt"), LogText)
        ' The two wanted tags sit among unrelated ARTIST, CATALOG and TITLE tags with LOG before
        ' CUESHEET, so they must be found by name, not by position.
        Tool("flac", "-s -f -T ARTIST=Artist --tag-from-file=""LOG=" & Path.Combine(folder, "log.txt") & """ -T CATALOG=123 --tag-from-file=""CUESHEET=" &
             Path.Combine(folder, "CDImage.cue") & """ -T TITLE=Album -o " & InFolder("Album.flac") & " " & InFolder("CDImage.wav"))
        Tool("flac", "-s -f -T ARTIST=Artist -T TITLE=Album -o " & InFolder("Plain.flac") & " " & InFolder("CDImage.wav"))
        RunStart(folder, Path.Combine(folder, "Album.flac"))
        Assert.Equal(CueText.Replace("CDImage.wav", "Album.wav"), Read("Album.cue"))
        Assert.Equal(LogText, Read("Album.log"))
        ' A FLAC without a CUESHEET tag still decodes to WAV but produces no cue sheet.
        RunStart(folder, Path.Combine(folder, "Plain.flac"))
        Assert.True(File.Exists(Path.Combine(folder, "Plain.wav")))
        Assert.False(File.Exists(Path.Combine(folder, "Plain.cue")))
    End Sub

    <Fact>
    Public Sub RipperCallEncodesRelativeToTheWorkingFolder()
        ' Four arguments: the names are relative to the working folder, and the .wv extension of
        ' the output chooses WavPack; the cue, log and cover are still embedded.
        RunStart(folder, "CDImage.wav", "Rip.wv", "CDImage")
        AssertWavPackTags(InFolder("Rip.wv"))
    End Sub

    <Fact>
    Public Sub RipperCallFallsBackToTheOriginalName()
        ' missing.wav does not exist, so the third name is encoded instead and the output takes
        ' its base name, CDImage.flac rather than Rip.flac.
        RunStart(folder, "missing.wav", "Rip.flac", "CDImage.wav")
        Assert.True(File.Exists(Path.Combine(folder, "CDImage.flac")))
        ' When the fallback name is missing too, the program exits with 255 and logs that the
        ' input file does not exist.
        Assert.Equal(255, RunStart(folder, "missing.wav", "Rip.flac", "gone.wav"))
        Assert.Contains("入力ファイルが存在しません", ProgramLog())
    End Sub

    ''' <summary>Bytes of the JPEG in the MP3's ID3v2.3 APIC frame; 0 without one.</summary>
    Private Function CoverBytes(ByVal mp3 As String) As Integer
        Dim b As Byte() = File.ReadAllBytes(Path.Combine(folder, mp3))
        ' Code page 28591 maps each byte to the char of the same value, so string indexes are byte
        ' offsets.
        Dim s As String = Encoding.GetEncoding(28591).GetString(b)
        Dim frame As Integer = s.IndexOf("APIC")
        If frame < 0 Then Return 0
        ' The ID3v2.3 frame size is the four big-endian bytes after the four-byte frame ID.
        Dim size As Integer = (CInt(b(frame + 4)) << 24) Or (CInt(b(frame + 5)) << 16) Or (CInt(b(frame + 6)) << 8) Or b(frame + 7)
        ' Frame data ends at frame + 10 + size; subtracting the offset of the JPEG start marker FF
        ' D8 FF gives the image's length, e.g. frame 100, size 5000, marker at 130 gives 4980.
        Return frame + 10 + size - s.IndexOf(ChrW(&HFF) & ChrW(&HD8) & ChrW(&HFF), frame)
    End Function

    <Fact>
    Public Sub LameTakesTheAlbumsCoverAsASmallJpeg()
        Dim library As String = NewFolder()
        ' 400 by 400 random pixels make a large PNG, so fitting under the size limit below needs a
        ' smaller re-encoded JPEG.
        MakeCover(Path.Combine(folder, "big.png"), 400)
        Tool("wavpack", "-q -y --write-binary-tag ""Cover Art (Front)=@" & Path.Combine(folder, "big.png") & """ " & InFolder("CDImage.wav") & " -o """ & Path.Combine(library, "Artist - Album.wv") & """")
        ' lame mode takes the library folder, artist, album, a level, then the input and output;
        ' the library's "Artist - Album.wv" matches and supplies the cover.
        Assert.Equal(0, RunStart(folder, "lame", library, "Artist", "Album", "2", "CDImage.wav", "out.mp3"))
        Assert.InRange(CoverBytes("out.mp3"), 1, 129999)
        ' The library must be left untouched: nothing is extracted or written into it.
        Assert.Equal({Path.Combine(library, "Artist - Album.wv")}, Directory.GetFiles(library))
    End Sub

    <Fact>
    Public Sub LameWithoutAMatchHasNoArtAndRefusesABadLevel()
        Dim library As String = NewFolder()
        ' The library is empty, so no cover is found, yet the MP3 is still made and level 9 is
        ' accepted.
        Assert.Equal(0, RunStart(folder, "lame", library, "Artist", "Album", "9", "CDImage.wav", "out.mp3"))
        Assert.True(File.Exists(Path.Combine(folder, "out.mp3")))
        Assert.Equal(0, CoverBytes("out.mp3"))
        ' Level 10 is out of range: exit code 255 and a log line saying the option number is
        ' invalid.
        Assert.Equal(255, RunStart(folder, "lame", library, "Artist", "Album", "10", "CDImage.wav", "bad.mp3"))
        Assert.Contains("単体オプション番号が不正です", ProgramLog())
    End Sub

End Class
