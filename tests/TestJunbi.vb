''' <summary>
''' テストの準備と画面操作。ランチャーの main は多重起動防止の Mutex を解放しないため、
''' すべて同じ1本のスレッドで動かす。
''' </summary>
Friend Module TestJunbi

    ''' <summary>
    ''' Lets reflection reach the non-public msgbox_text field of a form and the protected
    ''' Control.OnClick.
    ''' </summary>
    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    ''' <summary>
    ''' Work items for the single UI thread: the caller adds them, and the thread takes them in
    ''' order.
    ''' </summary>
    Private ReadOnly hQueue As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' Started when the module is first used, so every Jikkou call runs on this same thread.
    ''' </summary>
    Private ReadOnly hThread As Threading.Thread = UIThreadKidou()

    Private Function UIThreadKidou() As Threading.Thread
        Dim hT As New Threading.Thread(Sub()
                                           ' GetConsumingEnumerable blocks while the queue is
                                           ' empty, so the loop never ends. IsBackground keeps the
                                           ' thread from holding the process open.
                                           For Each hSyori In hQueue.GetConsumingEnumerable()
                                               hSyori()
                                           Next
                                       End Sub)
        hT.IsBackground = True
        ' Windows Forms and its dialogs expect a single-threaded apartment.
        hT.SetApartmentState(Threading.ApartmentState.STA)
        hT.Start()
        Return hT
    End Function

    ''' <summary>
    ''' hSyori をUIスレッドで実行する。その間に開いたフォームは、一番上のものを順に
    ''' hSousa で操作する。メッセージボックスと操作の残っていないフォームは閉じ、
    ''' その文字列を返す。
    ''' </summary>
    Function Jikkou(ByVal hSyori As Action, ParamArray hSousa() As Action(Of Form)) As List(Of String)
        Dim hHyouji As New List(Of String)
        ' The actions are used in order, one for each non-message form that comes to the top while
        ' hSyori runs.
        Dim hNokori As New Queue(Of Action(Of Form))(hSousa)
        Dim hErr As Exception = Nothing
        Using hOwari As New Threading.ManualResetEventSlim
            hQueue.Add(Sub()
                           Dim hSousaTyu As Boolean = False
                           ' A Windows Forms timer created on this thread ticks only while the
                           ' thread pumps messages, that is, inside the modal loops and message
                           ' loops that hSyori starts.
                           Dim hTimer As New Timer With {.Interval = 200}
                           AddHandler hTimer.Tick,
                               Sub()
                                   If Application.OpenForms.Count = 0 Then Exit Sub
                                   ' The last open form is taken as the topmost one.
                                   Dim hForm As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   Dim hText As Reflection.FieldInfo = hForm.GetType().GetField("msgbox_text", Flags)
                                   ' A form with a msgbox_text field counts as a message box and
                                   ' is always recorded and closed, even while an action runs. Any
                                   ' other form is closed only when no action is running and none
                                   ' is left. In the serial test, for example, the serial form
                                   ' takes an action, a later tick closes the resulting message
                                   ' box, and then the next action is taken.
                                   If hText IsNot Nothing OrElse (Not hSousaTyu AndAlso hNokori.Count = 0) Then
                                       hHyouji.Add(If(hText Is Nothing, hForm.Text, hText.GetValue(hForm)))
                                       hForm.Close()
                                   ElseIf Not hSousaTyu Then
                                       ' 操作の中で開くメッセージボックスを閉じられるよう、Tick の外で操作する
                                       Dim hTugi As Action(Of Form) = hNokori.Dequeue()
                                       ' Until the action finishes, this stops later ticks from
                                       ' taking another action or closing this form.
                                       hSousaTyu = True
                                       hForm.BeginInvoke(Sub()
                                                             Try
                                                                 hTugi(hForm)
                                                             Catch ex As Exception
                                                                 ' Errors from actions and from hSyori are stored
                                                                 ' here and rethrown on the calling thread after the
                                                                 ' run ends.
                                                                 hErr = ex
                                                             End Try
                                                             hSousaTyu = False
                                                         End Sub)
                                   End If
                               End Sub
                           hTimer.Start()
                           Try
                               hSyori()
                           Catch ex As Exception
                               hErr = ex
                           End Try
                           hTimer.Dispose()
                           ' EndSyori の Application.Exit が残した終了要求を、次の実行の前に捨てる
                           Application.DoEvents()
                           hOwari.Set()
                       End Sub)
            ' Blocks the test thread until the UI thread has finished the whole run.
            hOwari.Wait()
        End Using
        ' The original exception is kept as the InnerException.
        If hErr IsNot Nothing Then Throw New Exception(hErr.Message, hErr)
        Return hHyouji
    End Function

    ''' <summary>コントロールのクリック</summary>
    Sub Click(ByVal hControl As Control)
        ' Calls the protected OnClick so that the Click handlers run without mouse input.
        GetType(Control).GetMethod("OnClick", Flags).Invoke(hControl, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' 空のレジストリと構成フォルダで、インストールフォルダを作る。
    ''' hSNo が Nothing でなければ FlasmSNo に、FlasmDir にインストールフォルダを記録する。
    ''' </summary>
    Function Install(ByVal hSNo As String) As String
        ' With False, the delete does nothing when the key is absent, so every test starts from an
        ' empty SHARP tree.
        Registry.LocalMachine.DeleteSubKeyTree("Software\SHARP", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\SHARP", False)
        ' A random folder for each call keeps the tests from sharing files.
        Dim hDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(hDir, "Launcher"))
        ' Points XDG_CONFIG_HOME into the install folder so each test gets its own configuration;
        ' appConfigPath is set to the Launcher.ini path under it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(hDir, "config"))
        appConfigPath = Path.Combine(hDir, "config", "sharp", "torvorix", "Launcher.ini")
        ' 新しいプロセスと同じく、構成ファイル新規作成フラグと表示タグを戻す
        GetType(Form_Launcher).Assembly.GetType("Launcher.Launcher").GetField("IniFileSinkiSakuseiFlg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        TagsIndex = 0
        If hSNo IsNot Nothing Then Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\flasmmaker", "FlasmSNo", hSNo)
        ' FlasmDir is written in every case, even when FlasmSNo is not.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\flasmmaker", "FlasmDir", hDir)
        Return hDir
    End Function

    ''' <summary>タグ（タイトル、画像番号、プログラムのname|id|iconpath）の Launcher.ini を書く</summary>
    Sub IniKaku(ByVal hFile As String, ParamArray hTags() As String)
        Dim hXml As String = "<launcher>"
        For Each hTag As String In hTags
            ' Fields are split on ',' and program parts on '|', and values go into the attributes
            ' as written, so no value may contain ',', '|' or XML markup characters. For example,
            ' "A,09,pa|/bin/true|0" gives tag A with image "09" and one program, pa.
            Dim hKoumoku() As String = hTag.Split(","c)
            hXml &= String.Format("<tag title=""{0}"" image=""{1}"">", hKoumoku(0), hKoumoku(1))
            For hIx As Integer = 2 To hKoumoku.Length - 1
                Dim hP() As String = hKoumoku(hIx).Split("|"c)
                hXml &= String.Format("<program name=""{0}"" id=""{1}"" iconpath=""{2}"" />", hP(0), hP(1), hP(2))
            Next
            hXml &= "</tag>"
        Next
        File.WriteAllText(hFile, hXml & "</launcher>")
    End Sub

    ''' <summary>構成ファイルのタグのタイトル</summary>
    Function Titles(ByVal hFile As String) As String()
        Dim hDoc As New Xml.XmlDocument
        hDoc.Load(hFile)
        ' Returns the title attribute of every tag in document order, or an empty array when there
        ' are no tags.
        Return hDoc.SelectNodes("/launcher/tag/@title").Cast(Of Xml.XmlNode).Select(Function(n) n.Value).ToArray()
    End Function

End Module
