<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_SerialNoIn
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label_SerialNo = New System.Windows.Forms.Label()
        Me.TextBox_SerialNo = New System.Windows.Forms.TextBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_SerialNo
        '
        Me.Label_SerialNo.AutoSize = True
        Me.Label_SerialNo.Location = New System.Drawing.Point(12, 15)
        Me.Label_SerialNo.Name = "Label_SerialNo"
        Me.Label_SerialNo.Text = "シリアルNoを入力してください。"
        '
        'TextBox_SerialNo
        '
        Me.TextBox_SerialNo.Location = New System.Drawing.Point(12, 40)
        Me.TextBox_SerialNo.Name = "TextBox_SerialNo"
        Me.TextBox_SerialNo.Size = New System.Drawing.Size(296, 19)
        Me.TextBox_SerialNo.TabIndex = 0
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(152, 72)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 1
        Me.Button_OK.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(233, 72)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 2
        Me.Button_Cancel.Text = "キャンセル"
        '
        'Form_SerialNoIn
        '
        Me.AcceptButton = Me.Button_OK
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(320, 107)
        Me.Controls.Add(Me.Label_SerialNo)
        Me.Controls.Add(Me.TextBox_SerialNo)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Form_SerialNoIn"
        Me.Text = "シリアルNo入力"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_SerialNo As System.Windows.Forms.Label
    Friend WithEvents TextBox_SerialNo As System.Windows.Forms.TextBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
