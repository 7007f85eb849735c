' Applies an update for the installed product, then opens Release.txt. RunUpdate first tries the
' per-user registry key. If that step fails, it falls back to only raising the machine-wide
' version value. On success it reads the install folder from the per-user key, deletes an old
' shortcut and stale files, and records a serial and version under the machine key. It then passes
' the folder to IniFileHenkan, which turns relative program and icon paths in Launcher.ini into
' absolute ones.
Imports Microsoft.Win32
Imports System.IO
Module ReleaseNoteUpdater
	' アップデートの起動
	Sub Main()
		RunUpdate()
	End Sub

	<STAThread()>
	Sub RunUpdate()
		Dim reg As RegistryKey
		Dim installdir As String

		Try
			' If the key is missing, reg is Nothing and SetValue throws, so control goes to the
			' fallback below.
			reg = Registry.CurrentUser.OpenSubKey("Software\SHARP\flasmmaker", True)
			reg.SetValue("VERSION", "1.10.03")
		Catch ex As Exception
			Dim temp_flasmver As String
			Try
				reg = Registry.LocalMachine.OpenSubKey("Software\SHARP\flasmmaker", True)
				temp_flasmver = reg.GetValue("FlasmVer")
				' VB treats Nothing as an empty string here, so an empty value also counts as not
				' installed.
				If temp_flasmver <> Nothing Then
					reg.SetValue("FlasmVer", "1.10.03")
					reg.Close()
					Try
						System.Diagnostics.Process.Start("Release.txt")
					Catch ex2 As Exception
					End Try
				Else
					reg.Close()
					MessageBox.Show("製品がインストールされていません" & vbCr & "製品をインストールした後、アップデートを行って下さい", "アップデートできませんでした", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End If
			Catch ex3 As Exception
				MessageBox.Show("製品がインストールされていません" & vbCr & "製品をインストールした後、アップデートを行って下さい", "アップデートできませんでした", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End Try

			Exit Sub
		End Try

		installdir = reg.GetValue("INSTALLDIR")
		' Adds a trailing backslash, so C:\App becomes C:\App\ and later concatenations form valid
		' paths.
		If installdir.Substring(installdir.Length - 1, 1) <> "\" Then
			installdir = installdir & "\"
		End If
		reg.Close()

		Try

			Try
				' スタートメニュー上のショートカットの削除
				File.Delete("C:\Documents and Settings\All Users\スタート メニュー\プログラム\SHARP NEXTONE FLASMMAKER\FLASMMAKER.lnk")
			Catch exS As Exception
			End Try

			' These deletions share one Try, so a failure on one skips those after it. The
			' relative paths resolve against the current directory.
			Try
				' コンフィグファイルの削除
				File.Delete(".\gahen\gahen.exe.config")
				File.Delete(".\Launcher\flasmmaker.exe.config")
				File.Delete(".\Launcher\flasmmaker.pdb")
				File.Delete(".\Launcher\imagecomboboxcontrol.pdb")
			Catch exF As Exception
			End Try

			Dim regDataInstall As RegistryKey
			regDataInstall = Registry.LocalMachine.CreateSubKey("Software\Sharp\flasmmaker")
			regDataInstall.SetValue("FlasmSNo", 1)

			' Builds major, then minor and build padded to two digits, so version 1.10.3 gives
			' 1.10.03.
			Dim Flasm_Ver As String = String.Format("{0}.{1}.{2}", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString, System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString.PadLeft(2, "0"), System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build.ToString.PadLeft(2, "0"))
			regDataInstall.SetValue("FlasmVer", Flasm_Ver)
			regDataInstall.Close()

			Call IniFileHenkan(installdir)

			Try
				System.Diagnostics.Process.Start("Release.txt")
			Catch ex2 As Exception
			End Try
		Catch ex As Exception
			MessageBox.Show(ex.Message, "アップデートできませんでした", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End Try
	End Sub

	Private Sub IniFileHenkan(ByVal hInstalldir As String)
		Dim hIni As String
		' A missing Launcher.ini is skipped without a message. Any other error is rethrown to
		' RunUpdate, which shows its message.
		Try
			hIni = hInstalldir & "Launcher\Launcher.ini"
			doc.Load(hIni)
			doc_to_hensu()

			' 配置情報の読み込み
			Dim r1, r2 As Integer
			' Each of the 10 by 10 slots that matches a known relative path is replaced by its
			' absolute path under hInstalldir. Other values stay as they are.
			For r1 = 0 To 9
				For r2 = 0 To 9
					Select Case kousei_tag_programid(r1, r2)
						Case "..\ebooks\ebook1\ebook1.exe"
							kousei_tag_programid(r1, r2) = hInstalldir & "ebooks\ebook1\ebook1.exe"
						Case "..\ebooks\ebook2\ebook2.exe"
							kousei_tag_programid(r1, r2) = hInstalldir & "ebooks\ebook2\ebook2.exe"
						Case "..\ebooks\ebook3\ebook3.exe"
							kousei_tag_programid(r1, r2) = hInstalldir & "ebooks\ebook3\ebook3.exe"
						Case "..\gahen\gahen.exe"
							kousei_tag_programid(r1, r2) = hInstalldir & "gahen\gahen.exe"
					End Select
				Next
			Next

			For r1 = 0 To 9
				For r2 = 0 To 9
					Select Case kousei_tag_programicon(r1, r2)
						Case "Icon\flasm_icon04.png"
							kousei_tag_programicon(r1, r2) = hInstalldir & "Launcher\Icon\flasm_icon04.png"
						Case "Icon\素材icon_sea.png"
							kousei_tag_programicon(r1, r2) = hInstalldir & "Launcher\Icon\素材icon_sea.png"
						Case "Icon\素材icon_bal.png"
							kousei_tag_programicon(r1, r2) = hInstalldir & "Launcher\Icon\素材icon_bal.png"
						Case "Icon\素材icon_biz.png"
							kousei_tag_programicon(r1, r2) = hInstalldir & "Launcher\Icon\素材icon_biz.png"
						Case "Icon\画編icon02.png"
							kousei_tag_programicon(r1, r2) = hInstalldir & "Launcher\Icon\画編icon02.png"
					End Select
				Next
			Next

			' Writes the changes back through hensu_to_doc and saves them to the same path, hIni.
			hensu_to_doc()
			DocSave(hIni)
		Catch ex1 As IO.FileNotFoundException
		Catch ex As Exception
			Throw
		End Try
	End Sub
End Module
