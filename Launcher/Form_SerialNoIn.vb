''' <summary>
''' Dialog that checks a typed serial number and records the registration. A blank entry or a failed
''' SerialNoKensyo check shows a message and keeps the dialog open. A valid number writes "1" to the
''' FlasmSNo value under HKEY_LOCAL_MACHINE, which the startup check reads again once this form
''' closes. Cancel closes the dialog without writing anything.
''' </summary>
Public Class Form_SerialNoIn

    '----------------------------------------------------------------
    ' OKボタン：シリアルNoを検証し、正しければ登録する
    '----------------------------------------------------------------
    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        ' シリアルNo未入力の場合
        If Trim(TextBox_SerialNo.Text) = "" Then
            MsgBox("シリアルNoを入力してください。", MsgBoxStyle.Exclamation, "シリアルNo入力")
            Exit Sub
        End If

        ' シリアルNoの検証
        If Not SerialNoKensyo(Trim(TextBox_SerialNo.Text)) Then
            MsgBox("シリアルNoが正しくありません。", MsgBoxStyle.Exclamation, "シリアルNo入力")
            Exit Sub
        End If

        ' シリアルNo設定済みをレジストリに記録する
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\SHARP\flasmmaker", "FlasmSNo", "1")
        Me.Close()
    End Sub

    '----------------------------------------------------------------
    ' キャンセルボタン
    '----------------------------------------------------------------
    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

End Class
