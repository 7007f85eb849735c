''' <summary>ランチャー（main から、プログラムと同じ流れで）</summary>
Public Class LauncherTests

    ''' <summary>
    ''' Folder of the assembly that holds Form_Launcher; one test renames its Icon folder and
    ''' another points a program icon at a file inside it.
    ''' </summary>
    Private ReadOnly hExeDir As String = Path.GetDirectoryName(GetType(Form_Launcher).Assembly.Location)

    <Fact>
    Sub IconFolderNasi_Syuryo()
        ' A serial value of "1" lets the other tests reach the launcher window, so the missing
        ' folder is the only failure this test sets up.
        Install("1")
        Dim hIcon As String = Path.Combine(hExeDir, "Icon")
        ' The folder is renamed rather than deleted so that the Finally block can restore it for
        ' the later tests, which all run in one process against the same build folder.
        Directory.Move(hIcon, hIcon & "_")
        Try
            ' Only this one message is collected, so main is expected to stop before any launcher
            ' window opens.
            Assert.Equal({"アイコンを格納したフォルダが存在しません"}, Jikkou(AddressOf main).ToArray())
        Finally
            Directory.Move(hIcon & "_", hIcon)
        End Try
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("5")>
    Sub FlasmSNoNasi_Fumei_InstallNG(ByVal hSNo As String)
        ' Nothing leaves FlasmSNo unwritten, and "5" is neither of the "0" and "1" values used
        ' elsewhere; both cases are expected to end with the same message.
        Install(hSNo)
        Assert.Equal({"製品が正しくインストールされていません"}, Jikkou(AddressOf main).ToArray())
        ' The absence of a configuration file shows that main stopped before it created or copied
        ' Launcher.ini.
        Assert.False(File.Exists(appConfigPath))
    End Sub

    <Fact>
    Sub SerialNo_KaraMoBangouMoKyohi_CancelDeSyuryo()
        ' "0" puts main on the serial-entry path, where Form_SerialNoIn opens before the launcher.
        Install("0")
        ' Builds one form action per entered value: it types the number and presses OK. Each OK
        ' that fails yields a message box, which Jikkou records and closes.
        Dim hNyuryoku As Func(Of String, Action(Of Form)) =
            Function(hNo) Sub(f)
                              DirectCast(f, Form_SerialNoIn).TextBox_SerialNo.Text = hNo
                              DirectCast(f, Form_SerialNoIn).Button_OK.PerformClick()
                          End Sub
        ' The three actions run on the serial form in this order: an empty entry, then a
        ' well-formed number that the stub SerialNoKensyo rejects, then Cancel.
        Dim hHyouji = Jikkou(AddressOf main, hNyuryoku(""), hNyuryoku("1234-5678-9012"),
                             Sub(f) DirectCast(f, Form_SerialNoIn).Button_Cancel.PerformClick())
        Assert.Equal({"シリアルNoを入力してください。", "シリアルNoが正しくありません。"}, hHyouji.ToArray())
        ' Cancelling leaves the stored serial at "0" and writes no configuration.
        Assert.Equal("0", RegRead("Software\SHARP\flasmmaker", "FlasmSNo"))
        Assert.False(File.Exists(appConfigPath))
    End Sub

    <Fact>
    Sub IniCopy_FlasmTagTuika_BackupAri()
        Dim hDir = Install("1")
        ' Tag A holds one program whose icon field is "0", and tag B has no programs.
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"), "A,09,pa|/bin/true|0", "B,04")
        Assert.Equal({"ランチャー"}, Jikkou(AddressOf main).ToArray())
        ' The single Launcher.ini_* file beside the configuration holds the original two tags, so
        ' the earlier file is kept as a backup.
        Assert.Equal({"A", "B"}, Titles(Directory.GetFiles(Path.GetDirectoryName(appConfigPath), "Launcher.ini_*").Single()))

        ' 書いたものを読み戻す
        doc.Load(appConfigPath)
        doc_to_hensu()
        ' Index 2 is expected to be the last used tag: A and B keep slots 0 and 1, and the
        ' FLASMMAKER tag is appended after them.
        Assert.Equal(2, LastTagIx)
        Assert.Equal({"A", "B", "FLASMMAKER"}, kousei_tag_title.Take(3))
        Assert.Equal("/bin/true", kousei_tag_programid(0, 0))
        ' Range(0, 6) with TakeWhile checks that the added tag has exactly these five programs and
        ' that its sixth slot is empty.
        Assert.Equal({"フラズム", "シーズン", "バラエティ", "ビジネス", "画編"}, Enumerable.Range(0, 6).Select(Function(j) kousei_tag_programname(2, j)).TakeWhile(Function(n) n IsNot Nothing))
        ' Program paths in the added tag are absolute, built from the FlasmDir that Install
        ' writes.
        Assert.Equal(hDir & "\gahen\gahen.exe", kousei_tag_programid(2, 4))
        Assert.Equal(hDir & "\Launcher\Icon\画編icon02.png", kousei_tag_programicon(2, 4))
    End Sub

    <Fact>
    Sub IniNasi_KaranoNaiyoKaraSakusei_BackupNasi()
        Install("1")
        Jikkou(AddressOf main)
        ' With no Launcher.ini in the install folder, the new file holds only the FLASMMAKER tag,
        ' and no backup is made.
        Assert.Equal({"FLASMMAKER"}, Titles(appConfigPath))
        Assert.Empty(Directory.GetFiles(Path.GetDirectoryName(appConfigPath), "Launcher.ini_*"))
    End Sub

    <Fact>
    Sub Tag10Ko_FlasmTagTuikaDekinai()
        Dim hDir = Install("1")
        ' Ten tags, T1 to T10, all with image "01", fill every tag slot.
        Dim hTags() As String = Enumerable.Range(1, 10).Select(Function(i) "T" & i & ",01").ToArray()
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"), hTags)
        Assert.Equal({"すでにタグが10個登録されているため" & vbCr & "FLASMMAKERのタグは追加できませんでした。", "ランチャー"},
                     Jikkou(AddressOf main).ToArray())
        ' The file keeps the ten tags in their order, with nothing added.
        Assert.Equal(hTags.Select(Function(t) t.Split(","c)(0)), Titles(appConfigPath))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub AccessAis1Tag_MiInstallNaraSakujo(ByVal hInstalled As Boolean)
        Dim hDir = Install("1")
        ' 未インストール：AccessSNo "1" でも AccessDir が無い、ais1SNo "0"
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\accessmaker", "AccessSNo", "1")
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\AIS1", "ais1SNo", If(hInstalled, "1", "0"))
        If hInstalled Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\accessmaker", "AccessDir", hDir)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\ais1", "ais1Dir", hDir)
        End If
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"), "A,01", "ACCESSMAKER,02", "AIS1,03", "B,04")
        Jikkou(AddressOf main)
        ' The ACCESSMAKER and AIS1 tags are expected to stay in place when hInstalled is True and
        ' to be removed otherwise. A, B and the appended FLASMMAKER tag keep their order in both
        ' cases.
        Assert.Equal(If(hInstalled, {"A", "ACCESSMAKER", "AIS1", "B", "FLASMMAKER"}, {"A", "B", "FLASMMAKER"}),
                     Titles(appConfigPath))
    End Sub

    <Fact>
    Sub Window_TagNoIro_TagClickDeProgramHyouji()
        Dim hDir = Install("1")
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"),
                "A,09,pa|/bin/true|" & Path.Combine(hExeDir, "Icon", "flasm_icon04.png"), "B,04,pb|/bin/false|0")
        Dim hHyouji = Jikkou(AddressOf main,
            Sub(f)
                Dim hF = DirectCast(f, Form_Launcher)
                ' Reads the pixel at (1, 1) of each tag button's background image, one per tag in
                ' panel order: A, B, then the appended FLASMMAKER tag.
                Dim hIro = hF.FlowLayoutPanel_Tag.Controls.Cast(Of Control).Select(Function(c) DirectCast(c.BackgroundImage, Bitmap).GetPixel(1, 1).ToArgb())
                Assert.Equal({Color.FromArgb(220, 0, 0).ToArgb(), Color.FromArgb(0, 160, 0).ToArgb(), Color.FromArgb(0, 0, 255).ToArgb()}, hIro)
                ' On opening, only the first tag's program is listed, and its icon is loaded from
                ' the real file given as iconpath.
                Assert.Equal({"pa"}, hF.FlowLayoutPanel_Program.Controls.OfType(Of Label).Select(Function(l) l.Text))
                Assert.NotNull(hF.FlowLayoutPanel_Program.Controls.OfType(Of PictureBox).Single().Image)
                ' Clicking the second tag button replaces the listed programs with those of B.
                Click(hF.FlowLayoutPanel_Tag.Controls(1))
                Assert.Equal({"pb"}, hF.FlowLayoutPanel_Program.Controls.OfType(Of Label).Select(Function(l) l.Text))
            End Sub)
        Assert.Equal({"ランチャー"}, hHyouji.ToArray())
    End Sub

    <Fact>
    Sub ProgramClick_HikisuTukiDeKidou_DekinakerebaMessage()
        Dim hDir = Install("1")
        Dim hScript As String = Path.Combine(hDir, "run.sh")
        ' The script writes the arguments it receives to the file out, so the test can see what
        ' the launcher passed.
        File.WriteAllText(hScript, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & hDir & "/out""" & vbLf)
        Process.Start("chmod", "+x " & hScript).WaitForExit()
        ' The first program's id is the script path followed by two words, which are expected to
        ' arrive as its arguments; the second program's id is a URL.
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"), "A,01,run|" & hScript & " first second|0,url|http://www.product-site.example|0")
        Dim hHyouji = Jikkou(AddressOf main,
            Sub(f)
                Dim hPict = DirectCast(f, Form_Launcher).FlowLayoutPanel_Program.Controls.OfType(Of PictureBox).ToArray()
                Click(hPict(0))
                ' The script runs in its own process, so the test waits up to ten seconds for out
                ' before clicking the second icon.
                Dim hLimit As Date = Now.AddSeconds(10)
                Do Until File.Exists(Path.Combine(hDir, "out")) OrElse Now > hLimit
                    Threading.Thread.Sleep(100)
                Loop
                Click(hPict(1))
            End Sub)
        Assert.Equal("first second", File.ReadAllText(Path.Combine(hDir, "out")).Trim())
        ' Starting the URL is expected to fail and show a message that begins with the URL and a
        ' carriage return.
        Assert.StartsWith("http://www.product-site.example" & vbCr & "を起動できませんでした。", hHyouji(0))
        Assert.Equal("ランチャー", hHyouji(1))
    End Sub

    <Fact>
    Sub WindowTojiru_KouseiKakikomi()
        Dim hDir = Install("1")
        IniKaku(Path.Combine(hDir, "Launcher", "Launcher.ini"), "A,01")
        ' The action changes the in-memory title while the window is open. After Jikkou closes the
        ' window, the file shows "A2", so closing the window writes the tag arrays back to the
        ' file.
        Jikkou(AddressOf main, Sub(f) kousei_tag_title(0) = "A2")
        Assert.Equal({"A2", "FLASMMAKER"}, Titles(appConfigPath))
    End Sub

End Class
