' Starts a single-instance launcher: it reads registry values to decide which of three products
' are installed, makes sure a per-user settings file exists, loads it, then adds or removes
' product tags before resolving program icons and running the launcher form until it closes. The
' tag data lives in shared kousei_tag_* arrays indexed by tag 0 to 9 and by program slot 0 to 9,
' with LastTagIx marking the last used tag (-1 when none). Each tag update edits those arrays,
' copies them back with hensu_to_doc and writes the file with DocSave, taking a timestamped backup
' first in most cases. The steps in main must keep their order: the settings file must exist
' before doc.Load, the tag updates come after doc_to_hensu, and AccessTagKosin runs before
' ais1TagKosin because it shifts ais1TagIx. The public helpers for icon lookup, argument
' splitting, image clearing and color folder lookup can be called from outside main.
Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Module members are shared for the whole process; the install results hold the 1/0/9 codes
''' returned by the check functions, and the public tag positions and flags are visible outside this
''' module.
''' </summary>
Module Launcher

    ''' <summary>
    ''' Managed layout of the shell's file-info record that SHGetFileInfo fills in; Marshal.SizeOf
    ''' of this structure is passed as cbFileInfo so the call knows the buffer size.
    ''' </summary>
    Public Structure SHFILEINFO
        ''' <summary>
        ''' Receives the icon handle when SHGFI_ICON is in the flags; IconSyutoku wraps it with
        ''' Icon.FromHandle.
        ''' </summary>
        Public hIcon As IntPtr ' : アイコンのハンドル 
        ''' <summary>
        ''' Receives the icon's index in the system image list; nothing in this module reads it.
        ''' </summary>
        Public iIcon As IntPtr ' : アイコンのインデックス 
        Public dwAttributes As Integer ' : システム属性 
        ''' <summary>
        ''' ByValTStr embeds the text inline as a fixed 260-character buffer instead of a pointer,
        ''' which keeps the structure at a fixed marshalled size.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValTStr, _
            SizeConst:=260)> _
            Public szDisplayName As String ' : 表示名 
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValTStr, _
            SizeConst:=80)> _
            Public szTypeName As String ' : 種類 
    End Structure 'SHFILEINFO 

    ''' <summary>
    ''' psfi is ByRef so the function writes into the caller's structure; IconSyutoku treats a zero
    ''' return value as failure and only then skips reading hIcon.
    ''' </summary>
    Public Declare Function SHGetFileInfo Lib _
                 "shell32.dll" Alias "SHGetFileInfo" ( _
        ByVal pszPath As String, _
        ByVal dwFileAttributes As Integer, _
        ByRef psfi As SHFILEINFO, _
        ByVal cbFileInfo As Integer, _
        ByVal uFlags As Integer) As IntPtr

    ''' <summary>
    ''' These flags are OR-ed together into uFlags; SHGFI_LARGEICON is zero, so including it changes
    ''' no bits and large is the size used by default.
    ''' </summary>
    Public Const SHGFI_ICON As Integer = &H100 ' アイコンの取得 
    Public Const SHGFI_LARGEICON As Integer = &H0 ' 大きいアイコン 
    Public Const SHGFI_SMALLICON As Integer = &H1 ' 小さいアイコン 
    ''' <summary>
    ''' Also OR-ed in by IconSyutoku, which only tests the call's return value against zero.
    ''' </summary>
    Public Const SHGFI_SYSICONINDEX = &H4000    'SHIL_系のアイコン取得フラグ

    ' flasmmakerインストールフラグ
    Private flasmmakerInstalled As Integer
    ' flasmmakerのタグ位置
    Public flasmmakerTagIx As Integer
    ' AccessMakerインストールフラグ
    Private accessmakerInstalled As Integer
    ' AccessMakerのタグ位置
    Public accessmakerTagIx As Integer
    ' ais1インストールフラグ
    Private ais1Installed As Integer
    ' ais1のタグ位置
    Public ais1TagIx As Integer

    '----------------------------------------------------------------
    ' 変数の定義
    '----------------------------------------------------------------

    ' flasmmaker起動時タグ表記済みフラグ（True:表記済み、False:表記無し(後付け追加))
    Public flasmmakerTagUmu As Boolean = False
    ' AccessMaker起動時タグ表記済みフラグ（True:表記済み、False:表記無し(後付け追加))
    Public accessmakerTagUmu As Boolean = False
    ' ais1起動時タグ表記済みフラグ（True:表記済み、False:表記無し(後付け追加))
    Public ais1TagUmu As Boolean = False
    ' タグINI最終インデックス（0始まり)
    Public LastTagIx As Integer = -1

    ''' <summary>
    ''' Set only when IniFileUmuCheck had to build the settings file from the KaranoNaiyo lines;
    ''' FlasmTagKosin then skips the backup, since there is no earlier user file to keep.
    ''' </summary>
    Private IniFileSinkiSakuseiFlg As Boolean = False

    '----------------------------------------------------------------
    ' ランチャーのメイン処理
    '----------------------------------------------------------------
    <STAThread()> _
    Sub main()
        '////////////////////////////////////////////
        ' 多重起動時に処理の終了
        '////////////////////////////////////////////
        Dim m As New Threading.Mutex(False, "TORVORIX LAUNCHER")
        ' The named mutex is shared across processes, so a second launcher sees the first one's
        ' ownership; WaitOne(0, False) tests it without waiting.
        Try
            ' False means another process owns the mutex; End stops the process at once, so
            ' nothing after this runs in the second instance.
            If Not m.WaitOne(0, False) Then
                MsgBox("ランチャーはすでに起動しています。", MsgBoxStyle.Information)
                ' Keeps the mutex object reachable up to this point so the garbage collector
                ' cannot finalize it before Close.
                GC.KeepAlive(m)
                m.Close()
                End
            End If
        Catch ex As System.Exception
            ' Any exception from WaitOne, including AbandonedMutexException when a previous owner
            ' exited without releasing, is treated as another launcher already running.
            MsgBox("ランチャーはすでに起動しています。", MsgBoxStyle.Information)
            End
        End Try

        ' カレントディレクトリを取得
        Dim dir As String = System.IO.Path.GetDirectoryName( _
        System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' Guarantees a trailing backslash so dir + "Icon" forms a child path; C:\apps would
        ' otherwise become C:\appsIcon. dir is used only for this folder check.
        If dir.Substring(dir.Length - 1) <> "\" Then
            dir = dir + "\"
        End If
        ' アイコン格納フォルダの存在チェック
        If Not System.IO.Directory.Exists(dir + "Icon") Then
            MsgBox("アイコンを格納したフォルダが存在しません", MsgBoxStyle.Critical, "ランチャー")
            Exit Sub
        End If

        ' flasmmakerインストール済みチェック
        flasmmakerInstalled = FlasmmakerInstalledCheck()
        ' AccessMakerインストール済みチェック
        accessmakerInstalled = AccessmakerInstalledCheck()
        ' ais1インストール済みチェック
        ais1Installed = ais1InstalledCheck()

        ' flasmmakerがインストール済みの場合
        If flasmmakerInstalled = 1 Then
            ' IniFileの存在チェック
            IniFileUmuCheck()

            ' Any failure from here on, in loading, the tag updates or the form, is shown in a
            ' message box and the launcher ends without the form; FileNotFoundException gets its
            ' own message naming appConfigPath.
            Try
                ' 構成体をロード
                doc.Load(appConfigPath)
                ' 構成体の変数部への格納
                doc_to_hensu()
                ' タグ更新処理
                FlasmTagKosin()
                ' Must run after FlasmTagKosin and before ais1TagKosin: when it removes a tag in
                ' front of the ais1 tag it lowers ais1TagIx, and ais1TagKosin then works on that
                ' shifted position.
                AccessTagKosin()
                ais1TagKosin()
                ' アイコン画像をセットする
                IconImageSet()
                ' ランチャーフォーム起動 
                ' Blocks until the launcher form closes.
                System.Windows.Forms.Application.Run(New Form_Launcher)
            Catch ex As IO.FileNotFoundException
                MsgBox("構成ファイル " + appConfigPath + " が存在しません。", MsgBoxStyle.Critical)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        ElseIf flasmmakerInstalled = 9 Then
            '製品が正しくインストールされていません
            MsgBox("製品が正しくインストールされていません", MsgBoxStyle.Critical, "ランチャー")
        End If
        ' Reached after the form closes or after any message above; a flasmmaker result of 0 also
        ' falls through to here with no message. KeepAlive holds the mutex through the whole
        ' Application.Run before the handle is closed.
        GC.KeepAlive(m)
        m.Close()
    End Sub

    '----------------------------------------------------------------
    ' flasmmakerインストール済みチェック処理
    '
    ' 返り値
    '   1 : flasmmakerインストール済み and flasmmakerシリアルNo設定済み
    '   0 : flasmmakerインストール済み and flasmmakerシリアルNo未設定
    '   9 : flasmmakerインストールチェックNG
    '----------------------------------------------------------------
    Private Function FlasmmakerInstalledCheck() As Integer
        Dim hRegRead As String

        ' レジストリ
        ' Key : Software\SHARP\flasmmaker
        ' Value : FlasmSNo
        hRegRead = RegRead("Software\SHARP\flasmmaker", "FlasmSNo")
        ' Comparing a String with = Nothing is also true for an empty string, so an empty value
        ' counts as a failed read and gives 9.
        If hRegRead = Nothing Then
            ' レジストリ取得失敗の場合
            Return 9
        ElseIf hRegRead = "0" Then
            ' シリアルNo未設定の場合
            ' シリアルNo入力フォームを起動
            System.Windows.Forms.Application.Run(New Form_SerialNoIn)

            ' Application.Run blocks until Form_SerialNoIn closes, and the value is then read
            ' again: "1" gives 1, anything else, including a missing value, gives 0, and main then
            ' ends without the launcher form.
            If RegRead("Software\SHARP\flasmmaker", "FlasmSNo") <> "1" Then
                Return 0
            Else
                Return 1
            End If
        ElseIf hRegRead = "1" Then
            ' シリアルNo設定済みの場合
            Return 1
        Else
            ' Any value other than "0" or "1" is treated as a bad installation.
            Return 9
        End If
    End Function

    '----------------------------------------------------------------
    ' AccessMakerインストール済みチェック処理
    '
    ' 返り値
    '   1 : AccessMakerインストール済み and AccessMakerシリアルNo設定済み
    '   0 : AccessMakerインストール済み and AccessMakerシリアルNo未設定
    '   9 : AccessMakerインストールチェックNG
    '----------------------------------------------------------------
    Private Function AccessmakerInstalledCheck() As Integer
        Dim hRegRead As String
        Dim hRegDir As String

        ' レジストリ
        ' Key : Software\SHARP\accessmaker
        ' Value : AccessSNo
        hRegRead = RegRead("Software\SHARP\accessmaker", "AccessSNo")
        ' Unlike the flasmmaker check, "0" returns 0 without showing a serial form, and "1" only
        ' counts when the AccessDir value is also present.
        If hRegRead = Nothing Then
            ' レジストリ取得失敗の場合
            Return 9
        ElseIf hRegRead = "0" Then
            ' シリアルNo未設定の場合
            Return 0
        ElseIf hRegRead = "1" Then
            ' シリアルNo設定済みの場合
            ' レジストリ
            ' Key : Software\SHARP\accessmaker
            ' Value : AccessDir
            hRegDir = RegRead("Software\SHARP\accessmaker", "AccessDir")
            ' A missing or empty AccessDir turns a set serial into 9; AccessTagKosin removes the
            ' tag for both 0 and 9, since only 1 keeps it.
            If hRegDir = Nothing Then
                ' レジストリ取得失敗の場合
                Return 9
            End If
            Return 1
        Else
            Return 9
        End If
    End Function

    '----------------------------------------------------------------
    ' ais1インストール済みチェック処理
    '
    ' 返り値
    '   1 : ais1インストール済み and ais1シリアルNo設定済み
    '   0 : ais1インストール済み and ais1シリアルNo未設定
    '   9 : ais1インストールチェックNG
    '----------------------------------------------------------------
    Private Function ais1InstalledCheck() As Integer
        Dim hRegRead As String
        Dim hRegDir As String

        ' レジストリ
        ' Key : Software\SHARP\AIS1
        ' Value : ais1SNo
        hRegRead = RegRead("Software\SHARP\AIS1", "ais1SNo")
        ' Same shape as AccessmakerInstalledCheck: "0" gives 0 at once, and "1" also needs the
        ' ais1Dir value.
        If hRegRead = Nothing Then
            ' レジストリ取得失敗の場合
            Return 9
        ElseIf hRegRead = "0" Then
            ' シリアルNo未設定の場合
            Return 0
        ElseIf hRegRead = "1" Then
            ' シリアルNo設定済みの場合
            ' レジストリ
            ' Key : Software\SHARP\ais1
            ' Value : ais1Dir
            hRegDir = RegRead("Software\SHARP\ais1", "ais1Dir")
            ' The directory is read from a key path that differs from the serial value's key only
            ' in letter case; registry key names are case-insensitive, so both reads reach the
            ' same key.
            If hRegDir = Nothing Then
                ' レジストリ取得失敗の場合
                Return 9
            End If
            Return 1
        Else
            Return 9
        End If
    End Function

    '----------------------------------------------------------------
    ' Initファイル存在チェック処理
    '----------------------------------------------------------------
    Private Sub IniFileUmuCheck()
        ' Acts only when appConfigPath is missing, so an existing user settings file is never
        ' overwritten here.
        If Not IO.File.Exists(appConfigPath) Then
            ' ユーザーアプリケーションデータフォルダに「Launcher.ini」が存在しない場合
            ' (%AppData%\sharp\torvorix)
            ' FlasmMakerのインストールフォルダより「Launcher.ini」を取得
            ' appdataにコピーする
            Dim hDir As String
            Dim hFile As String
            Dim hStr As String

            ' インストールフォルダの取得
            hDir = RegRead("Software\SHARP\flasmmaker", "FlasmDir")
            ' The folder value is joined with Launcher\Launcher.ini below, so it needs a trailing
            ' backslash.
            If hDir.Substring(hDir.Length - 1) <> "\" Then
                hDir = hDir & "\"
            End If
            ' ファイル名
            hFile = hDir & "Launcher\Launcher.ini"
            If System.IO.File.Exists(hFile) Then
                ' Launcher.iniが存在する場合
                Dim objReader As New System.IO.StreamReader(hFile, System.Text.Encoding.GetEncoding("utf-8"))
                hStr = objReader.ReadToEnd()
                objReader.Close()

                ' (%AppData%\sharp\torvorix)
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\sharp\torvorix")
                Dim objWriter As New System.IO.StreamWriter(appConfigPath, False, System.Text.Encoding.GetEncoding("utf-8"))
                objWriter.Write(hStr)
                objWriter.Close()
            Else
                ' Launcher.iniが存在しない場合
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\sharp\torvorix")
                ' With no template, the file is built from the KaranoNaiyo strings, one per line,
                ' and the flag below records that this file is new.
                Dim objWriter As New System.IO.StreamWriter(appConfigPath, False, System.Text.Encoding.GetEncoding("utf-8"))
                For Each a As String In KaranoNaiyo
                    objWriter.WriteLine(a)
                Next
                objWriter.Close()
                ' 新規起動チェック用にフラグON
                IniFileSinkiSakuseiFlg = True
            End If
        End If
    End Sub

    ''' ******************************************************************
    ''' タグの更新処理 for flasmmaker
    '''
    ''' 処理概要説明
    ''' ①flasmmakerのインストールの有無をチェックする
    ''' ②flasmmakerインストールあり、かつflasmmakerタグが未設定の場合
    ''' 　最終タグの後ろにflasmmakerタグを追加する
    ''' ③flasmmakerインストール無し、かつflasmmakerタグが設定済みの場合
    '''   flasmmakerタグ位置の後部タグをタグのIni上で前詰めする
    ''' ******************************************************************
    Private Sub FlasmTagKosin()
        ' A tag is added only when flasmmakerTagUmu is False, so an existing flasmmaker tag is
        ' left where it is and nothing is saved.
        If flasmmakerInstalled = 1 Then
            ' flasmmakerがインストール済みの場合
            If flasmmakerTagUmu = False Then
                ' flasmmakerタグが未登録の場合
                If LastTagIx < 9 Then
                    ' タグに空きがある場合
                    ' Iniファイルを新規作成していない場合のみ
                    ' 現在のIniを保存
                    If Not IniFileSinkiSakuseiFlg Then
                        ' Launcher.ini_YYYYMMDD_HHmmssをappdata\sharp\torvorix内に作成
                        IniFileBackup()
                    End If

                    ' Ten tags fit at indexes 0 to 9: with LastTagIx at 8 the new tag takes 9, and
                    ' at 9 the limit message is shown instead. The new tag gets image code "02",
                    ' which ImageFolderKensaku maps to "blue", and five program slots 0 to 4; slot
                    ' 0 holds a web address and slots 1 to 4 hold executables under the install
                    ' folder, each with an icon under Launcher\Icon. hensu_to_doc must run before
                    ' DocSave, because DocSave writes the document, not the arrays.
                    Dim hDir As String
                    ' インストールフォルダの取得
                    hDir = RegRead("Software\SHARP\flasmmaker", "FlasmDir")
                    ' The folder value becomes the prefix of every program and icon path set
                    ' below, so it needs a trailing backslash.
                    If hDir.Substring(hDir.Length - 1) <> "\" Then
                        hDir = hDir & "\"
                    End If

                    ' 最終タグの後部に追加する
                    LastTagIx = LastTagIx + 1
                    ' タグのタイトルをセット
                    kousei_tag_title(LastTagIx) = "FLASMMAKER"
                    ' タグの画像において02をセット
                    kousei_tag_image(LastTagIx) = "02"

                    ' タグ内のプログラムのnameをセット
                    kousei_tag_programname(LastTagIx, 0) = "フラズム"
                    ' タグ内のプログラムのidをセット（起動対象のURL）
                    kousei_tag_programid(LastTagIx, 0) = "http://www.product-site.example"
                    ' タグ内のプログラムのiconpathをセット
                    kousei_tag_programicon(LastTagIx, 0) = hDir & "Launcher\Icon\flasm_icon04.png"

                    ' タグ内のプログラムのnameをセット
                    kousei_tag_programname(LastTagIx, 1) = "シーズン"
                    ' タグ内のプログラムのidをセット
                    kousei_tag_programid(LastTagIx, 1) = hDir & "ebooks\ebook1\ebook1.exe"
                    ' タグ内のプログラムのiconpathをセット
                    kousei_tag_programicon(LastTagIx, 1) = hDir & "Launcher\Icon\素材icon_sea.png"

                    ' タグ内のプログラムのnameをセット
                    kousei_tag_programname(LastTagIx, 2) = "バラエティ"
                    ' タグ内のプログラムのidをセット
                    kousei_tag_programid(LastTagIx, 2) = hDir & "ebooks\ebook2\ebook2.exe"
                    ' タグ内のプログラムのiconpathをセット
                    kousei_tag_programicon(LastTagIx, 2) = hDir & "Launcher\Icon\素材icon_bal.png"

                    ' タグ内のプログラムのnameをセット
                    kousei_tag_programname(LastTagIx, 3) = "ビジネス"
                    ' タグ内のプログラムのidをセット
                    kousei_tag_programid(LastTagIx, 3) = hDir & "ebooks\ebook3\ebook3.exe"
                    ' タグ内のプログラムのiconpathをセット
                    kousei_tag_programicon(LastTagIx, 3) = hDir & "Launcher\Icon\素材icon_biz.png"

                    ' タグ内のプログラムのnameをセット
                    kousei_tag_programname(LastTagIx, 4) = "画編"
                    ' タグ内のプログラムのidをセット
                    kousei_tag_programid(LastTagIx, 4) = hDir & "gahen\gahen.exe"
                    ' タグ内のプログラムのiconpathをセット
                    kousei_tag_programicon(LastTagIx, 4) = hDir & "Launcher\Icon\画編icon02.png"

                    ' 変数部を構成体へ移し替える
                    hensu_to_doc()

                    ' iniの書き込み
                    DocSave()
                Else
                    ' すでにタグが10個登録されている場合
                    ' flasmmakerのタグは追加出来ない
                    MsgBox("すでにタグが10個登録されているため" & vbCr & _
                            "FLASMMAKERのタグは追加できませんでした。", MsgBoxStyle.Exclamation, "タグの自動追加")
                End If
            End If
        Else
            ' flasmmakerがインストールされていない場合
            If flasmmakerTagUmu = True Then
                ' flasmmakerタグが存在する場合

                ' 現在起動中のIniを保存
                ' Launcher.ini_YYYYMMDD_HHmmssをappdata\sharp\torvorix内に作成
                IniFileBackup()

                ' Removal calls TagNaiyouIdou with each pair (t, t + 1) from the tag's index up to
                ' (8, 9), shifting every later tag down one slot, then clears slot 9. With the tag
                ' at 3 and LastTagIx 5, tags 4 and 5 land at 3 and 4 and LastTagIx becomes 4;
                ' TagsIndex is reset to 0 so the display starts from the first tag of the
                ' shortened list.
                Dim hTarget As Integer
                ' タグを前詰めする
                For hTarget = flasmmakerTagIx To 8
                    ' 挿入及び移動
                    TagNaiyouIdou(hTarget, hTarget + 1)
                Next
                ' 最終タグの消去
                TagNaiyouDelete(9)

                ' 構成体へ反映
                hensu_to_doc()

                ' iniの書き込み
                DocSave()

                ' 最終タグ位置を一つ前詰め
                LastTagIx = LastTagIx - 1

                ' ランタイム中のタグの表示位置を初期化
                TagsIndex = 0
            End If
        End If
    End Sub

    ''' ************************************************************************************
    ''' タグの更新処理　for AccessMaker
    '''
    ''' 処理概要説明
    ''' ①AccessMakerのインストールの有無をチェックする
    ''' ②AccessMakerインストールあり、かつAccessMakerタグが設定済みの場合 ※Flasmmakerと異なる処理
    ''' 　特になにもしない
    ''' ③AccessMakerインストール無し、かつAccessMakerタグが存在する場合
    '''   AccessMakerタグ位置の後部タグをタグのIni上で前詰めする
    ''' ************************************************************************************
    Private Sub AccessTagKosin()
        ' AccessMakerがインストールされていない場合
        If Not accessmakerInstalled = 1 Then
            ' AccessMakerタグが存在する場合
            If accessmakerTagUmu = True Then
                ' 現在起動中のIniを保存
                ' Launcher.ini_YYYYMMDD_HHmmssをappdata\sharp\torvorix内に作成
                IniFileBackup()

                ' Runs for install results 0 and 9 alike, with the same shift as in FlasmTagKosin.
                ' ais1TagIx is lowered only when it lies after this tag: access at 2 and ais1 at 4
                ' leaves ais1 at 3, where the shift moved it.
                Dim hTarget As Integer
                ' タグを前詰めする
                For hTarget = accessmakerTagIx To 8
                    ' 挿入及び移動
                    TagNaiyouIdou(hTarget, hTarget + 1)
                Next
                ' ais1タグが後ろにある場合はその位置も一つ前詰め
                If ais1TagIx > accessmakerTagIx Then ais1TagIx = ais1TagIx - 1
                ' 最終タグの消去
                TagNaiyouDelete(9)

                ' 構成体へ反映
                hensu_to_doc()

                ' iniの書き込み
                DocSave()

                ' 最終タグ位置を一つ前詰め
                LastTagIx = LastTagIx - 1

                ' ランタイム中のタグの表示位置を初期化
                TagsIndex = 0
            End If
        End If
    End Sub

    ''' ************************************************************************************
    ''' タグの更新処理　for ais1
    '''
    ''' 処理概要説明
    ''' ①ais1のインストールの有無をチェックする
    ''' ②ais1インストールあり、かつais1タグが設定済みの場合 ※Flasmmakerと異なる処理
    ''' 　特になにもしない
    ''' ③ais1インストール無し、かつais1タグが存在する場合
    '''   ais1タグ位置の後部タグをタグのIni上で前詰めする
    ''' ************************************************************************************
    Private Sub ais1TagKosin()
        ' ais1がインストールされていない場合
        If Not ais1Installed = 1 Then
            ' ais1タグが存在する場合
            If ais1TagUmu = True Then
                ' 現在起動中のIniを保存
                ' Launcher.ini_YYYYMMDD_HHmmssをappdata\sharp\torvorix内に作成
                IniFileBackup()

                ' Uses ais1TagIx as AccessTagKosin left it, which is why main calls AccessTagKosin
                ' first; the shift and LastTagIx update match the other removals.
                Dim hTarget As Integer
                ' タグを前詰めする
                For hTarget = ais1TagIx To 8
                    ' 挿入及び移動
                    TagNaiyouIdou(hTarget, hTarget + 1)
                Next
                ' 最終タグの消去
                TagNaiyouDelete(9)

                ' 構成体へ反映
                hensu_to_doc()

                ' iniの書き込み
                DocSave()

                ' 最終タグ位置を一つ前詰め
                LastTagIx = LastTagIx - 1

                ' ランタイム中のタグの表示位置を初期化
                TagsIndex = 0
            End If
        End If
    End Sub

    '----------------------------------------------------------------
    ' 現在のIniをバックアップする処理
    '----------------------------------------------------------------
    Sub IniFileBackup()
        Dim hFileName As String

        ' Launcher.ini_YYYYMMDD_HHmmssをappdata\sharp\torvorix内に作成
        hFileName = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\sharp\torvorix\Launcher.ini_"
        ' The name ends in the date and time to the second, as Launcher.ini_ then yyyyMMdd_HHmmss;
        ' two backups in the same second share one name, and Copy with True overwrites the first.
        hFileName = hFileName & Format(Now, "yyyyMMdd") & "_" & Format(Now, "HHmmss")

        ' Copy errors are ignored, so a missing source or a failed backup does not stop the tag
        ' update that follows.
        Try
            System.IO.File.Copy(appConfigPath, hFileName, True)
        Catch ex As System.Exception

        End Try
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：EndSyori
    ''' 機能    ：構成体及び変数部の内容をファイル（Ini)に書き込む
    ''' 引数    ：Form_Launcher         F           ランチャーのフォーム ByRef
    ''' 戻り値  ：なし
    ''' 備考    ：変数部の値を構成部に移し替える処理あり
    ''' ******************************************************************
    Public Sub EndSyori(ByRef F As Form_Launcher)
        ' 変数部を構成体へ反映
        hensu_to_doc()

        ' コンフィグファイルへ出力
        Call DocSave()

        ' アプリケーションを終了する
        Application.Exit()
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：IconSyutoku
    ''' 機能    ：ファイルに関連付けられたアイコンを取得する
    ''' 引数    ：String         hFileName         ファイル名 byVal
    '''           String         hIconFileName     アイコンファイル名（"0"の場合のみファイルから取得） byVal
    ''' 戻り値  ：アイコン（取得できない場合はNothing）
    ''' ******************************************************************
    Public Function IconSyutoku(ByVal hFileName As String, ByVal hIconFileName As String) As Icon
        ' Returns Nothing unless hIconFileName is exactly "0"; only then is the icon read from the
        ' program file through the shell.
        Dim Ret As IntPtr               ' 戻り値' IntPtr値を受け取る
        Dim shfi As New SHFILEINFO      ' SHFILEINFO構造体
        Dim _Icon As Icon = Nothing
        Dim hArguments() As String
        Dim hOnlyFilename As String

        If hIconFileName = "0" Then
            Try
                ' アイコンを取得する
                Call GetArguments(hFileName, hOnlyFilename, hArguments)
                ' GetArguments strips trailing space-separated arguments so the shell gets the
                ' bare path; for example "C:\app\run.exe -a" is looked up as "C:\app\run.exe".
                Ret = SHGetFileInfo(hOnlyFilename, 0, shfi, _
                            System.Runtime.InteropServices.Marshal.SizeOf(shfi), _
                            SHGFI_SYSICONINDEX Or SHGFI_ICON Or SHGFI_LARGEICON)

                ' アイコンを取り出す
                If Not (Ret.Equals(IntPtr.Zero)) Then
                    ' Icon.FromHandle wraps the shell's handle as an Icon; any exception in this
                    ' Try leaves _Icon as Nothing.
                    _Icon = Icon.FromHandle(shfi.hIcon)

                End If
            Catch ex As System.Exception

            End Try
        End If

        ' Iconの値を返す
        Return _Icon
    End Function

    ''' ******************************************************************
    ''' 関数名  ：Clear_Image
    ''' 機能    ：画像をクリアする
    ''' 引数    ：PictureBox    hPict   クリアする対象のオブジェクト byVal
    ''' 戻り値  ：なし
    ''' ******************************************************************
    Public Sub Clear_Image(ByVal hPict As PictureBox)
        ' Disposing before clearing frees the image's resources now instead of waiting for the
        ' garbage collector; a box with no image is left as it is, so a second call changes
        ' nothing.
        With hPict
            If Not .Image Is Nothing Then
                .Image.Dispose()        'オブジェクトを解放する
                .Image = Nothing        'コントロールから開放
            End If
        End With
    End Sub

    ''' ******************************************************************
    ''' タグの画像番号から画像フォルダ名を取得する
    ''' <param name="hIno">画像番号</param>
    ''' <returns>画像フォルダ名</returns>
    ''' ******************************************************************
    Public Function ImageFolderKensaku(ByVal hIno As String) As String
        ' Codes must be two-digit strings from "01" to "10"; "1" or "11" fall to Case Else and
        ' give Nothing.
        Select Case hIno
            Case "01"
                Return "black"
            Case "02"
                Return "blue"
            Case "03"
                Return "glay"
            Case "04"
                Return "green"
            Case "05"
                Return "lightblue"
            Case "06"
                Return "orange"
            Case "07"
                Return "orangeyellow"
            Case "08"
                Return "pink"
            Case "09"
                Return "red"
            Case "10"
                Return "yellow"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' ******************************************************************
    ''' タグ内の複数のアイコンイメージをimageに設定する
    ''' ******************************************************************
    Public Sub IconImageSet()
        Dim hIx As Integer
        Dim hJx As Integer

        ' Walks all 10 tags and 10 program slots; tags with an empty title and slots with an empty
        ' id are skipped (String = Nothing is true for ""), so their IconImage entries keep their
        ' earlier values, while checked slots may store Nothing from IconSyutoku.
        For hIx = 0 To 9
            If kousei_tag_title(hIx) <> Nothing Then
                For hJx = 0 To 9
                    ' アイコンを呼び出して変数に保存する
                    If kousei_tag_programid(hIx, hJx) <> Nothing Then
                        IconImage(hIx, hJx) = IconSyutoku(kousei_tag_programid(hIx, hJx), kousei_tag_programicon(hIx, hJx))
                    End If
                Next
            End If
        Next
    End Sub


    ''' ******************************************************************
    ''' 関数名  ：DocSave
    ''' 機能    ：構成体をファイルに保存する
    ''' ******************************************************************
    Public Sub DocSave(Optional ByVal hPath As String = Nothing)
        '///////////////////////////////////////////////////////////////
        '   ファイルに書き込む（パス省略時は構成ファイル）
        '///////////////////////////////////////////////////////////////
        Try
            ' If returns hPath unless it is Nothing, so a call without an argument saves to
            ' appConfigPath; an empty string is not Nothing and is passed through as the path.
            doc.Save(If(hPath, appConfigPath))
        Catch ex As Exception
            ' Err is filled from the caught exception; number 5 shows the read-only or permission
            ' message, and any other number shows Err.Description.
            If Err.Number = 5 Then
                MsgBox("ランチャーの設定を保存することができませんでした。" & vbCr & _
                       Directory.GetCurrentDirectory & "\Launcher.ini" & vbCr & _
                       "が読み取り専用になっているか又は更新権限がありません。", MsgBoxStyle.Exclamation)
            Else
                MsgBox(Err.Description)
            End If
        End Try
    End Sub


    ''' ******************************************************************
    ''' 文字列からファイル名と引数に分割する
    ''' <param name="hstring">引数付きファイル名が来る</param>
    ''' <param name="hFilename">引数なしファイル名が返される</param>
    ''' <param name="hArguments">引数が返される</param>
    ''' ******************************************************************
    Public Sub GetArguments(ByVal hstring As String, ByRef hFilename As String, ByRef hArguments() As String)
        ' Tokens are collected right to left, each with its characters reversed; hIx is the index
        ' of the last stored token, -1 while none.
        Dim hArg() As String = Nothing          ' 一時的に格納する文字列配列
        Dim hIx As Integer = -1                 ' 引数の数を示すインデックス  -1:引数なし
        Dim hStr As String = Nothing            ' 一時的に格納する文字列
        Dim hWk As String = ""                  ' 作業用文字列

        ' With no separating space found, hFilename stays the whole trimmed input.
        hFilename = Trim(hstring)

        hstring = Trim(hstring)
        ' Scanning stops at the first '\' or '.' seen from the end, so spaces in folder names are
        ' never taken as separators; only text after the last '\' or '.' can be split.
        For hIy As Integer = hstring.Length To 1 Step -1    ' 最後の文字から1文字目に到達するまで

            hWk = hstring.Substring(hIy - 1, 1)  ' 元データ中の1文字を取り出す
            Select Case hWk
                Case " "                                        ' 空白の場合
                    If hStr <> "" Then                  ' データがある場合
                        hIx = hIx + 1
                        ReDim Preserve hArg(hIx)        ' 1つ拡張する
                        hArg(hIx) = hStr
                        ' Each stored token moves the file name's cut back to just before this
                        ' space.
                        hFilename = hstring.Substring(0, hIy - 1)   ' 空白より前をファイル名とする
                    End If
                    ' Consecutive spaces leave hStr empty, so they store nothing.
                    hStr = ""
                Case "\"                ' フォルダ区切りの場合
                    Exit For
                Case "."          ' 拡張子の区切りの場合
                    Exit For
                Case Else
                    hStr = hStr & hWk                     ' 1文字保持
            End Select
        Next hIy

        ' hArguments is assigned only when at least one token was found; otherwise the caller's
        ' array is left as passed. Trace for "C:\app\run.exe -a -b": from the end "b-" is stored
        ' at a space, then "a-", then "exe" is collected and dropped at '.'; hFilename is
        ' "C:\app\run.exe" and the loop below gives hArguments = {"-a", "-b"}.
        If hIx > -1 Then                                    ' 付加情報がある場合
            ReDim hArguments(0 To hIx)
            Dim hJx As Integer = 0
            ' 保持したのは逆順なので戻す
            For hIy As Integer = hIx To 0 Step -1
                hArguments(hJx) = ""
                For hJz As Integer = hArg(hIy).Length To 1 Step -1
                    ' 1文字ずつ逆順に保存
                    hArguments(hJx) = hArguments(hJx) & hArg(hIy).Substring(hJz - 1, 1)
                Next hJz
                hJx = hJx + 1
            Next hIy
        End If

    End Sub


End Module
