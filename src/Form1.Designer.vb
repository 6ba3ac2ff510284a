<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MondaiFileLabel = New System.Windows.Forms.Label
        Me.MondaiFileListBox = New System.Windows.Forms.ListBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'MondaiFileLabel
        '
        Me.MondaiFileLabel.AutoSize = True
        Me.MondaiFileLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MondaiFileLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.MondaiFileLabel.Location = New System.Drawing.Point(20, 15)
        Me.MondaiFileLabel.Name = "MondaiFileLabel"
        Me.MondaiFileLabel.Size = New System.Drawing.Size(132, 12)
        Me.MondaiFileLabel.TabIndex = 0
        Me.MondaiFileLabel.Text = "問題ファイルを選んでください"
        '
        'MondaiFileListBox
        '
        Me.MondaiFileListBox.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MondaiFileListBox.FormattingEnabled = True
        Me.MondaiFileListBox.ItemHeight = 19
        Me.MondaiFileListBox.Location = New System.Drawing.Point(20, 38)
        Me.MondaiFileListBox.Name = "MondaiFileListBox"
        Me.MondaiFileListBox.Size = New System.Drawing.Size(290, 137)
        Me.MondaiFileListBox.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(242, 190)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(68, 22)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "OK"
        '
        'Form1
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(331, 226)
        Me.Controls.Add(Me.MondaiFileLabel)
        Me.Controls.Add(Me.MondaiFileListBox)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "不等式 問題ファイル"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MondaiFileLabel As System.Windows.Forms.Label
    Friend WithEvents MondaiFileListBox As System.Windows.Forms.ListBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button

End Class
