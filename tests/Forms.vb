'Form1 と 助さん (Dialog2) を Show() で開いて操作する
Public Class Forms

    <Fact>
    Public Sub Form1ChoosesTheProblemFile()
        ' A fresh temporary folder holds one CSV and one non-CSV file, so the list must show
        ' exactly one item.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "不等式 問題.csv"), "1,x<1,x<1")
        File.WriteAllText(Path.Combine(Folder, "memo.txt"), "")
        ' MyFolder_Val is shared state read by Form1_Load, so it is set before the form is shown
        ' and put back to "." at the end.
        MyFolder_Val = Folder
        Dim StartForm As New Form1()
        StartForm.Show()
        Assert.Equal(1, StartForm.MondaiFileListBox.Items.Count)
        StartForm.Close()
        ' Close raises Closing, which builds DataFileName from the still-selected first item.
        Assert.Equal(Folder & "\不等式 問題.csv", DataFileName)
        MyFolder_Val = "."
    End Sub

    ''' <summary>
    ''' Sets number, operand and action in that order and returns the label, so each call checks how
    ''' Dialog2 joins the three into a sentence.
    ''' </summary>
    Private Shared Function Irai(ByVal Dlg As Dialog2, ByVal Ban As String, ByVal Shiki As String, ByVal Naiyo As String) As String
        Dlg.ShikiBanComboBox.SelectedItem = Ban
        Dlg.IraiShikiTextBox.Text = Shiki
        Dlg.IraiNaiyoComboBox.SelectedItem = Naiyo
        Return Dlg.IraiBunLabel.Text
    End Function

    <Fact>
    Public Sub Dialog2BuildsTheSentence()
        MaxShikiNo = 4
        Dim Dlg As New Dialog2()
        Dlg.Show()
        Assert.Equal("[1]式に3を足す。", Irai(Dlg, "1", "3", "を足す。"))
        Assert.Equal("[2]式から3を引く。", Irai(Dlg, "2", "3", "を引く。"))
        Assert.Equal("[1]式に-2を掛ける。", Irai(Dlg, "1", "-2", "を掛ける。"))
        Assert.Equal("[3]式を2で割る。", Irai(Dlg, "3", "2", "で割る。"))
        Assert.Equal("[1]式の2xを移項する。", Irai(Dlg, "1", "2x", "を移項する。"))
        ' With an empty operand, the sentence puts a space after the bracket and has no operand.
        Assert.Equal("[2] 式を計算する。", Irai(Dlg, "2", "", "を計算する。"))
        Assert.Equal("[3] 式が解です。", Irai(Dlg, "3", "", "が解です。"))
        ' 不定です。 and list appear alone, without an expression number.
        Assert.Equal("不定です。", Irai(Dlg, "1", "", "不定です。"))
        Assert.Equal("list", Irai(Dlg, "1", "", "list"))
        ' The number list has one entry for each expression up to MaxShikiNo.
        Assert.Equal(4, Dlg.ShikiBanComboBox.Items.Count)
        ' 打ち込んだ番号も依頼文に入り、「OK」で、表示の依頼文がそのまま指示になる
        Irai(Dlg, "1", "3", "を足す。")
        ' A typed number replaces the selection, so [12] is sent even though only 4 items exist.
        Dlg.ShikiBanComboBox.Text = "12"
        Dlg.OK_Button.PerformClick()
        Assert.Equal("[12]式に3を足す。", WindowCommand)
    End Sub

    <Fact>
    Public Sub Dialog2ClearKeepsItOpen()
        MaxShikiNo = 2
        WindowCommand = ""
        Dim Dlg As New Dialog2()
        Dlg.Show()
        Irai(Dlg, "1", "3", "を足す。")
        Dlg.ClearButton.PerformClick()
        Assert.Equal({"", "", "[]式"}, {Dlg.IraiShikiTextBox.Text, Dlg.IraiNaiyoComboBox.Text, Dlg.IraiBunLabel.Text})
        ' After Clear, the first Close leaves the dialog visible and WindowCommand empty.
        Dlg.Close()
        Assert.True(Dlg.Visible)
        Assert.Equal("", WindowCommand)
        ' 次に閉じると 隠さん が返る
        Dlg.Close()
        Assert.Equal("隠さん", WindowCommand)
    End Sub
End Class
