<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Launcher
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
        Me.FlowLayoutPanel_Tag = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel_Program = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel_Tag
        '
        Me.FlowLayoutPanel_Tag.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel_Tag.Name = "FlowLayoutPanel_Tag"
        Me.FlowLayoutPanel_Tag.Size = New System.Drawing.Size(560, 48)
        Me.FlowLayoutPanel_Tag.TabIndex = 0
        '
        'FlowLayoutPanel_Program
        '
        Me.FlowLayoutPanel_Program.AutoScroll = True
        Me.FlowLayoutPanel_Program.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel_Program.Name = "FlowLayoutPanel_Program"
        Me.FlowLayoutPanel_Program.TabIndex = 1
        '
        'Form_Launcher
        '
        Me.ClientSize = New System.Drawing.Size(560, 400)
        Me.Controls.Add(Me.FlowLayoutPanel_Program)
        Me.Controls.Add(Me.FlowLayoutPanel_Tag)
        Me.Name = "Form_Launcher"
        Me.Text = "ランチャー"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel_Tag As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel_Program As System.Windows.Forms.FlowLayoutPanel
End Class
