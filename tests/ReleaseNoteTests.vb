''' <summary>アップデート（インストールフォルダから RunUpdate）</summary>
Public Class ReleaseNoteTests

    Private Const FlasmKey As String = "Software\SHARP\flasmmaker"

    <Fact>
    Sub Update_VersionKiroku_IniNoPathZettai()
        ' INSTALLDIR is written without a trailing backslash, so RunUpdate must add one before it
        ' builds paths. The serial "0" is expected to be replaced by 1.
        Dim hDir = Install("0")
        Registry.SetValue("HKEY_CURRENT_USER\" & FlasmKey, "INSTALLDIR", hDir)
        Registry.SetValue("HKEY_LOCAL_MACHINE\" & FlasmKey, "FlasmVer", "1.10.02")
        ' RunUpdate deletes these two files by relative path.
        Directory.CreateDirectory(Path.Combine(hDir, "gahen"))
        File.WriteAllText(Path.Combine(hDir, "gahen", "gahen.exe.config"), "")
        File.WriteAllText(Path.Combine(hDir, "Launcher", "flasmmaker.pdb"), "")
        Dim hIni As String = Path.Combine(hDir, "Launcher", "Launcher.ini")
        ' RunUpdate knows the relative paths of the first two programs but not the third, so only
        ' the first two should become absolute.
        IniKaku(hIni, "F,02,e|..\ebooks\ebook1\ebook1.exe|Icon\素材icon_sea.png,g|..\gahen\gahen.exe|Icon\画編icon02.png,o|..\other\o.exe|Icon\o.png")
        ' RunUpdate deletes files relative to the current directory, so the current directory must
        ' be the install folder.
        Environment.CurrentDirectory = hDir

        ' No message box or form is expected; a failure to open Release.txt is swallowed.
        Assert.Empty(Jikkou(AddressOf ReleaseNoteDisplay.ReleaseNoteUpdater.RunUpdate))
        Assert.Equal("1.10.03", Registry.GetValue("HKEY_CURRENT_USER\" & FlasmKey, "VERSION", Nothing))
        Assert.Equal("1", RegRead(FlasmKey, "FlasmSNo"))
        ' RunUpdate builds this value from the version of the executing assembly, so it matches
        ' only when that assembly's version is 1.10.3.
        Assert.Equal("1.10.03", RegRead(FlasmKey, "FlasmVer"))
        Assert.False(File.Exists(Path.Combine(hDir, "gahen", "gahen.exe.config")))
        Assert.False(File.Exists(Path.Combine(hDir, "Launcher", "flasmmaker.pdb")))
        doc.Load(hIni)
        doc_to_hensu()
        Assert.Equal({hDir & "\ebooks\ebook1\ebook1.exe", hDir & "\gahen\gahen.exe", "..\other\o.exe"},
                     Enumerable.Range(0, 3).Select(Function(j) kousei_tag_programid(0, j)))
        Assert.Equal({hDir & "\Launcher\Icon\素材icon_sea.png", hDir & "\Launcher\Icon\画編icon02.png", "Icon\o.png"},
                     Enumerable.Range(0, 3).Select(Function(j) kousei_tag_programicon(0, j)))
    End Sub

    <Theory>
    <InlineData("1.10.02")>
    <InlineData(Nothing)>
    Sub HKCUNasi_FlasmVerDakeKosin(ByVal hVer As String)
        ' Install clears HKCU and writes only HKLM. OpenSubKey therefore returns Nothing and
        ' SetValue throws, which sends RunUpdate down its fallback.
        Install("1")
        If hVer IsNot Nothing Then Registry.SetValue("HKEY_LOCAL_MACHINE\" & FlasmKey, "FlasmVer", hVer)
        Dim hHyouji = Jikkou(AddressOf ReleaseNoteDisplay.ReleaseNoteUpdater.RunUpdate)
        If hVer Is Nothing Then
            ' Without FlasmVer, GetValue returns Nothing, and the not-installed message is shown.
            Assert.Equal({"製品がインストールされていません" & vbCr & "製品をインストールした後、アップデートを行って下さい"}, hHyouji.ToArray())
        Else
            Assert.Empty(hHyouji)
            Assert.Equal("1.10.03", RegRead(FlasmKey, "FlasmVer"))
        End If
        ' The fallback path never creates the HKCU key.
        Assert.Null(Registry.CurrentUser.OpenSubKey(FlasmKey))
    End Sub

End Class
