''' <summary>
''' Collects one command from the user: a number picked in ShikiBanComboBox, an expression typed in
''' IraiShikiTextBox and a phrase from IraiNaiyoComboBox. IraiBunHyoji joins these into the preview
''' sentence in IraiBunLabel after every change. ResultJudge records how the dialog is being left,
''' and the Closing handler turns it into WindowCommand: the preview text after OK, "隠さん" otherwise.
''' The window position is kept in DB2Left and DB2Top between showings, so Closed saves it for the
''' next Load.
''' </summary>
Public Class Dialog2

    Private ResultJudge As String

    Private Sub Dialog2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = CInt(DB2Left)
        Me.Top = CInt(DB2Top)
        ' Starts as "kakusan" so that closing with the window's own close box, without pressing
        ' OK, yields "隠さん" from the Closing handler.
        ResultJudge = "kakusan"
        ShikiBanComboBox.Text = ""
        IraiShikiTextBox.Text = ""
        IraiNaiyoComboBox.Text = ""
        IraiBunLabel.Text = "[]式"
        ShikiHyojiLabel.Text = "式"

        ShikiBanComboBox.Items.Clear()
        ' Offers the numbers 1 through MaxShikiNo - 1 and then a blank item; with MaxShikiNo = 4
        ' the list is "1", "2", "3", "".
        For i As Integer = 1 To MaxShikiNo - 1
            ShikiBanComboBox.Items.Add(i.ToString)
        Next
        ShikiBanComboBox.Items.Add("")
        ShikiBanComboBox.EndUpdate()

        'フォーカスコントロール
        Me.Focus()
        ShikiBanComboBox.Select()

    End Sub

    Private Sub Dialog2_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        DB2Left = Me.Left
        DB2Top = Me.Top
    End Sub

    '「OK」ボタンの操作
    '・結果判定を「OK」に変化させる。
    '・ダイアログボックスを閉じる。
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ResultJudge = "OK"
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'コンボボックスを選択完了すると発生
    '・選択内容を処理する。
    Private Sub ShikibanComboBox_Selected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShikiBanComboBox.SelectedIndexChanged
    End Sub

    'テキストボックスのテキストが変更されたので、
    'ラベルのテキストも更新する
    Private Sub ShikibanComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShikiBanComboBox.SelectedIndexChanged, ShikiBanComboBox.TextChanged
        ' Text typed into either combo box refreshes the preview too, as a picked item does.
        IraiBunHyoji()
    End Sub

    Private Sub IraiShikiTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IraiShikiTextBox.TextChanged
        IraiBunHyoji()
    End Sub

    Private Sub IraiNaiyoComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IraiNaiyoComboBox.SelectedIndexChanged, IraiNaiyoComboBox.TextChanged
        IraiBunHyoji()
    End Sub

    Private Sub SikiHyojiLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShikiHyojiLabel.Click

    End Sub

    Private Sub IraiBunHyoji()
        '再表示します。（非表示にしたラベルを3回戻しても表示されない場合があるため）
        ShikiBanComboBox.Visible = True
        ShikiHyojiLabel.Visible = True
        IraiShikiTextBox.Visible = True

        'コンボボックスのテキストを元にラベルのテキストを変える
        '選択されたコンボボックスの項目に従って表示を変化
        Select Case IraiNaiyoComboBox.Text
                '足し算、掛け算
            Case "を足す。", "を掛ける。"
                '「式」にカーソルを合わせてもIntelliSenseが表示されないのが悩みのタネ
                ShikiHyojiLabel.Text = "式に"
                ' For example, number "2", expression "x" and phrase "を足す。" give "[2]式にxを足す。".
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "]" + ShikiHyojiLabel.Text + IraiShikiTextBox.Text + IraiNaiyoComboBox.Text
            Case "を引く。"
                ShikiHyojiLabel.Text = "式から"
                ' ↓ 手抜き
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "]" + ShikiHyojiLabel.Text + IraiShikiTextBox.Text + IraiNaiyoComboBox.Text
                '引数を必要としない「を計算する。」「で割る。」
            Case "で割る。", "計算する。"
                ShikiHyojiLabel.Text = "式を"
                ' ↓ 手抜き
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "]" + ShikiHyojiLabel.Text + IraiShikiTextBox.Text + IraiNaiyoComboBox.Text
            Case "を移項する。"
                ShikiHyojiLabel.Text = "式の"
                ' ↓ 手抜き
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "]" + ShikiHyojiLabel.Text + IraiShikiTextBox.Text + IraiNaiyoComboBox.Text
            ' The typed expression is hidden and left out, and a space and a literal "式" take the
            ' place of the prefix label, e.g. "[3] 式が解です。".
            Case "が解です。"
                IraiShikiTextBox.Visible = False
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "] " + "式" + IraiNaiyoComboBox.Text
            Case "を計算する。"
                ShikiHyojiLabel.Text = "式"
                IraiShikiTextBox.Visible = False
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "] " + "式" + IraiNaiyoComboBox.Text
            ' These phrases stand alone, so the number, prefix and expression are hidden and the
            ' preview is the phrase itself.
            Case "不定です。", "不能です。", "list", "help", "exit", "auto_change", "隠さん"
                ShikiBanComboBox.Visible = False
                ShikiHyojiLabel.Visible = False
                IraiShikiTextBox.Visible = False
                IraiBunLabel.Text = IraiNaiyoComboBox.Text
            Case Else
                ' With no matching phrase, the prefix label keeps whatever text the last matching
                ' branch gave it.
                IraiBunLabel.Text = "[" + ShikiBanComboBox.Text + "]" + ShikiHyojiLabel.Text + IraiShikiTextBox.Text
        End Select

    End Sub

    '「クリア」ボタンの操作
    '・「依頼する式」テキストボックスの内容を消去する。
    '　戻り値を「Clear」に変更する。
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ShikiBanComboBox.Text = ""
        IraiShikiTextBox.Text = ""
        IraiNaiyoComboBox.Text = ""
        ' Clearing the inputs fires their change handlers, which rebuild the preview, so the
        ' prefix and preview are reset explicitly afterwards.
        ShikiHyojiLabel.Text = "式"
        IraiBunLabel.Text = "[]式"

        ShikiBanComboBox.Select()
        ' "Clear" makes the next close attempt be cancelled once; see the Closing handler.
        ResultJudge = "Clear"
    End Sub

    'ダイアログボックスの終了操作
    Private Sub Dialog2_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Select Case ResultJudge
            Case "OK"
                WindowCommand = IraiBunLabel.Text
            Case "X", "kakusan"
                WindowCommand = "隠さん"
            Case Else
                ' Reached only when ResultJudge is "Clear"; resetting it to "kakusan" lets the
                ' following close go through with "隠さん".
                e.Cancel = True
                ResultJudge = "kakusan"
        End Select
    End Sub
End Class
