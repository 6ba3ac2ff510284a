''' <summary>
''' Lists the CSV problem files in MyFolder_Val and selects the first one. When the form closes, by
''' OK or from the title bar, it stores the chosen path in the shared DataFileName. Load restores
''' the window position from DB1Left/DB1Top, and Closed writes it back.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = CInt(DB1Left)
        Me.Top = CInt(DB1Top)

        '作業フォルダにある問題ファイル(*.csv)を並べ、最初のファイルを選んでおく
        MondaiFileListBox.Items.Clear()
        ' Only bare file names go into the list, so Closing has to join them back onto
        ' MyFolder_Val.
        For Each FilePath As String In System.IO.Directory.GetFiles(MyFolder_Val, "*.csv")
            MondaiFileListBox.Items.Add(System.IO.Path.GetFileName(FilePath))
        Next
        ' With no CSV files nothing is selected, and Closing then builds the folder path followed
        ' by a lone backslash.
        If MondaiFileListBox.Items.Count > 0 Then MondaiFileListBox.SelectedIndex = 0

        'フォーカスコントロール
        MondaiFileListBox.Select()
    End Sub

    Private Sub Form1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Saved here and read back in Load, so the form reopens where it was left.
        DB1Left = Me.Left
        DB1Top = Me.Top
    End Sub

    '「OK」ボタンの操作
    '・ダイアログボックスを閉じる。
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'ダイアログボックスの終了操作
    '・「OK」でもタイトルバーからでも、選ばれている問題ファイルを読み込むファイルにする。
    Private Sub Form1_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is raised before Closed, so DataFileName is set before the position is saved.
        DataFileName = MyFolder_Val & "\" & MondaiFileListBox.Text
    End Sub
End Class
