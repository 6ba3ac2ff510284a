<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog2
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
        Me.IraiNaiyoComboBox = New System.Windows.Forms.ComboBox
        Me.IraiNaiyoLabel = New System.Windows.Forms.Label
        Me.IraiShikiTextBox = New System.Windows.Forms.TextBox
        Me.IraiShikiLabel = New System.Windows.Forms.Label
        Me.ShikiHyojiLabel = New System.Windows.Forms.Label
        Me.KakkoUshiroLabel = New System.Windows.Forms.Label
        Me.ShikiBanComboBox = New System.Windows.Forms.ComboBox
        Me.KakkoMaeLabel = New System.Windows.Forms.Label
        Me.ShikiBanLabel = New System.Windows.Forms.Label
        Me.OK_Button = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.IraiBunLabel = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'IraiNaiyoComboBox
        '
        Me.IraiNaiyoComboBox.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.IraiNaiyoComboBox.FormattingEnabled = True
        Me.IraiNaiyoComboBox.Items.AddRange(New Object() {"を足す。", "を引く。", "を掛ける。", "で割る。", "を移項する。", "を計算する。", "が解です。", "不定です。", "不能です。", "", "list", "help", "exit", "隠さん"})
        Me.IraiNaiyoComboBox.Location = New System.Drawing.Point(105, 172)
        Me.IraiNaiyoComboBox.Name = "IraiNaiyoComboBox"
        Me.IraiNaiyoComboBox.Size = New System.Drawing.Size(145, 27)
        Me.IraiNaiyoComboBox.TabIndex = 21
        '
        'IraiNaiyoLabel
        '
        Me.IraiNaiyoLabel.AutoSize = True
        Me.IraiNaiyoLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.IraiNaiyoLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.IraiNaiyoLabel.Location = New System.Drawing.Point(42, 172)
        Me.IraiNaiyoLabel.Name = "IraiNaiyoLabel"
        Me.IraiNaiyoLabel.Size = New System.Drawing.Size(57, 12)
        Me.IraiNaiyoLabel.TabIndex = 20
        Me.IraiNaiyoLabel.Text = "依頼内容"
        '
        'IraiShikiTextBox
        '
        Me.IraiShikiTextBox.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.IraiShikiTextBox.Location = New System.Drawing.Point(103, 123)
        Me.IraiShikiTextBox.Name = "IraiShikiTextBox"
        Me.IraiShikiTextBox.Size = New System.Drawing.Size(147, 26)
        Me.IraiShikiTextBox.TabIndex = 19
        Me.IraiShikiTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'IraiShikiLabel
        '
        Me.IraiShikiLabel.AutoSize = True
        Me.IraiShikiLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.IraiShikiLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.IraiShikiLabel.Location = New System.Drawing.Point(37, 123)
        Me.IraiShikiLabel.Name = "IraiShikiLabel"
        Me.IraiShikiLabel.Size = New System.Drawing.Size(65, 12)
        Me.IraiShikiLabel.TabIndex = 18
        Me.IraiShikiLabel.Text = "依頼する式"
        '
        'ShikiHyojiLabel
        '
        Me.ShikiHyojiLabel.AutoSize = True
        Me.ShikiHyojiLabel.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ShikiHyojiLabel.Location = New System.Drawing.Point(193, 76)
        Me.ShikiHyojiLabel.Name = "ShikiHyojiLabel"
        Me.ShikiHyojiLabel.Size = New System.Drawing.Size(0, 19)
        Me.ShikiHyojiLabel.TabIndex = 17
        '
        'KakkoUshiroLabel
        '
        Me.KakkoUshiroLabel.AutoSize = True
        Me.KakkoUshiroLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.KakkoUshiroLabel.Location = New System.Drawing.Point(179, 70)
        Me.KakkoUshiroLabel.Name = "KakkoUshiroLabel"
        Me.KakkoUshiroLabel.Size = New System.Drawing.Size(18, 24)
        Me.KakkoUshiroLabel.TabIndex = 16
        Me.KakkoUshiroLabel.Text = "]"
        '
        'ShikiBanComboBox
        '
        Me.ShikiBanComboBox.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ShikiBanComboBox.FormattingEnabled = True
        Me.ShikiBanComboBox.Location = New System.Drawing.Point(114, 71)
        Me.ShikiBanComboBox.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.ShikiBanComboBox.Name = "ShikiBanComboBox"
        Me.ShikiBanComboBox.Size = New System.Drawing.Size(62, 27)
        Me.ShikiBanComboBox.TabIndex = 15
        '
        'KakkoMaeLabel
        '
        Me.KakkoMaeLabel.AutoSize = True
        Me.KakkoMaeLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.KakkoMaeLabel.Location = New System.Drawing.Point(99, 70)
        Me.KakkoMaeLabel.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.KakkoMaeLabel.Name = "KakkoMaeLabel"
        Me.KakkoMaeLabel.Size = New System.Drawing.Size(18, 24)
        Me.KakkoMaeLabel.TabIndex = 14
        Me.KakkoMaeLabel.Text = "["
        '
        'ShikiBanLabel
        '
        Me.ShikiBanLabel.AutoSize = True
        Me.ShikiBanLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ShikiBanLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ShikiBanLabel.Location = New System.Drawing.Point(38, 71)
        Me.ShikiBanLabel.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ShikiBanLabel.Name = "ShikiBanLabel"
        Me.ShikiBanLabel.Size = New System.Drawing.Size(44, 12)
        Me.ShikiBanLabel.TabIndex = 13
        Me.ShikiBanLabel.Text = "式番号"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(5, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(68, 22)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ClearButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ClearButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ClearButton.Location = New System.Drawing.Point(83, 4)
        Me.ClearButton.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(68, 22)
        Me.ClearButton.TabIndex = 1
        Me.ClearButton.Text = "クリア"
        '
        'IraiBunLabel
        '
        Me.IraiBunLabel.AutoSize = True
        Me.IraiBunLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.IraiBunLabel.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.IraiBunLabel.Location = New System.Drawing.Point(70, 15)
        Me.IraiBunLabel.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.IraiBunLabel.Name = "IraiBunLabel"
        Me.IraiBunLabel.Size = New System.Drawing.Size(140, 23)
        Me.IraiBunLabel.TabIndex = 12
        Me.IraiBunLabel.Text = "依頼文の表示"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ClearButton, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(161, 223)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(156, 30)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        'Dialog2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(331, 256)
        Me.Controls.Add(Me.IraiNaiyoComboBox)
        Me.Controls.Add(Me.IraiNaiyoLabel)
        Me.Controls.Add(Me.IraiShikiTextBox)
        Me.Controls.Add(Me.IraiShikiLabel)
        Me.Controls.Add(Me.ShikiHyojiLabel)
        Me.Controls.Add(Me.KakkoUshiroLabel)
        Me.Controls.Add(Me.ShikiBanComboBox)
        Me.Controls.Add(Me.KakkoMaeLabel)
        Me.Controls.Add(Me.ShikiBanLabel)
        Me.Controls.Add(Me.IraiBunLabel)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "助さん"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IraiNaiyoComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents IraiNaiyoLabel As System.Windows.Forms.Label
    Friend WithEvents IraiShikiTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IraiShikiLabel As System.Windows.Forms.Label
    Friend WithEvents ShikiHyojiLabel As System.Windows.Forms.Label
    Friend WithEvents KakkoUshiroLabel As System.Windows.Forms.Label
    Friend WithEvents ShikiBanComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents KakkoMaeLabel As System.Windows.Forms.Label
    Friend WithEvents ShikiBanLabel As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents IraiBunLabel As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
