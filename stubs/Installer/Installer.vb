' スタブ：製品のインストーラーの代用。
' 指定したフォルダの Launcher にビルド済みのランチャー（Icon フォルダ込み）をコピーし、
' 新規インストールと同じレジストリの値を記録する（シリアルNoは未入力の "0"）。
' 使い方：mono Installer.exe <インストールフォルダ>
Imports System.IO
Imports Microsoft.Win32

Module Installer

    Sub Main(ByVal args() As String)
        Dim hInstallDir As String = Path.GetFullPath(args(0))
        Dim hLauncherDir As String = Path.Combine(hInstallDir, "Launcher")
        Dim hBuildDir As String = AppDomain.CurrentDomain.BaseDirectory

        ' ランチャーとIconフォルダのコピー
        For Each hFile As String In Directory.GetFiles(hBuildDir, "*", SearchOption.AllDirectories)
            Dim hName As String = hFile.Substring(hBuildDir.Length)
            If hName.StartsWith("Launcher.") OrElse hName.StartsWith("Icon") Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(hLauncherDir, hName)))
                File.Copy(hFile, Path.Combine(hLauncherDir, hName), True)
            End If
        Next

        ' 新規インストールのレジストリ（シリアルNo未入力）
        Dim hReg As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\SHARP\flasmmaker")
        hReg.SetValue("FlasmSNo", "0")
        hReg.SetValue("FlasmDir", hInstallDir)
        hReg.SetValue("FlasmVer", "1.10.02")
        hReg.Close()
        hReg = Registry.CurrentUser.CreateSubKey("Software\SHARP\flasmmaker")
        hReg.SetValue("INSTALLDIR", hInstallDir)
        hReg.SetValue("VERSION", "1.10.02")
        hReg.Close()
    End Sub

End Module
