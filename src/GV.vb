' Holds the program's constants and shared fields. It builds the log, settings and executable
' locations from the application folder. LoadINI fills the Ini* fields through CF.ReadINI and
' substitutes defaults for values that come back empty.
Imports System.Text
Module GV

    Public Const SoftName As String = "EasyWavPack"
    Public Const Version As String = "Ver.2.6"
    Public Const LastUpdate As String = "2013/7/9"
    Public Const Programmer As String = "norvero"
    Public Const Homepage As String = "http://zennomex.net"
    Public Initialmsg As String = "ここにWaveファイル、Wvファイル、またはflacファイルをドラッグ&ドロップしてください"

    Public AppPath As String = System.AppDomain.CurrentDomain.BaseDirectory
    Public filePath As String = AppPath + "easywavpack.log"
    Public IniFile As String = AppPath + "easywavpack.ini"

    Public Cover As String
    Public CueSheet As String
    Public LogFile As String
    Public window As Boolean

    Public InputLame As String
    Public EncV As String
    Public name As String
    Public enc As Encoding = Encoding.GetEncoding("shift_jis")

    Public Mode As String = ""
    Public CD As String = ""

    Public CLAr As New System.Collections.ArrayList         '配列用

    Public Input As String = ""
    Public Output As String = ""
    Public Orgname As String = ""
    Public IniFolder As String
    Public IniMode As String
    Public IniSaveMode As String
    Public IniWvCmp As String
    Public IniWvExe As String

    Public Sub LoadINI()                '設定ファイルを読込
        IniFolder = CF.ReadINI("Save", "Folder")
        IniMode = CF.ReadINI("Encode", "Mode")
        IniSaveMode = CF.ReadINI("Save", "Mode")
        IniWvCmp = CF.ReadINI("WavPack", "Cmp")
        IniWvExe = CF.ReadINI("WavPack", "Exe")
        ' Adds a trailing backslash so file names can be appended directly, for example "D:\out"
        ' becomes "D:\out\". An empty folder is left empty.
        If Right(IniFolder, 1) <> "\" And IniFolder <> "" Then
            IniFolder = IniFolder + "\"
        End If
        ' Each empty setting falls back to a fixed default, so later code can rely on these fields
        ' never being empty.
        If IniMode = "" Then
            IniMode = "WavPack"
        End If
        If IniSaveMode = "" Then
            IniSaveMode = "org"
        End If
        If IniWvCmp = "" Then
            IniWvCmp = "高"
        End If
        If IniWvExe = "" Then
            IniWvExe = "True"
        End If
    End Sub
End Module
