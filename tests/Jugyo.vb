<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'生徒の指示を MainCalk に通し、画面に出たものと式の記憶を確かめる
Public Class Jugyo

    ''' <summary>
    ''' 入力が尽きたら例外にする。尽きたまま空文字を読み続けて止まらなくなるのを防ぐ。
    ''' </summary>
    Private Class Nyuryoku
        Inherits StringReader
        Public Sub New(ByVal Gyo() As String)
            ' Joining with vbLf and adding a final vbLf makes each array element exactly one line,
            ' including a trailing empty one.
            MyBase.New(String.Join(vbLf, Gyo) & vbLf)
        End Sub
        Public Overrides Function ReadLine() As String
            ReadLine = MyBase.ReadLine()
            If ReadLine Is Nothing Then Throw New EndOfStreamException("入力が尽きました")
        End Function
    End Class

    ''' <summary>
    ''' 問題ファイルを書いて読み込み、キーボードからの指示で MainCalk を最後まで進め、画面の表示を返す。
    ''' </summary>
    Friend Shared Function Jikko(ByVal Mondai As String, ByVal ParamArray Gyo() As String) As String
        Dim FileName As String = Path.GetTempFileName()
        File.WriteAllText(FileName, Mondai)
        ' ReadProblem returns one more than the number of problems read (five rows give 6), so 1
        ' is taken off.
        ProblemMaxNum = ReadProblem(FileName) - 1
        ' Reset so that a value left by an earlier test does not carry into this run.
        SukeShiyoSW = 0
        ' Console input and output are swapped for the whole process, which is why the assembly
        ' attribute turns off parallel tests.
        Console.SetIn(New Nyuryoku(Gyo))
        Dim Gamen As New StringWriter
        Console.SetOut(Gamen)
        MainCalk()
        Return Gamen.ToString()
    End Function

    ''' <summary>
    ''' 開いたモーダルのフォーム (助さん、メッセージボックス) を、少し後にタイトルバーから閉じたように閉じる。
    ''' </summary>
    Friend Shared Function TojiruTimer() As Timer
        ' The timer fires every 300 ms and keeps closing every open form until it is stopped, so
        ' each caller stops it in Finally.
        Dim Tm As New Timer With {.Interval = 300}
        AddHandler Tm.Tick, Sub()
                                ' OpenForms is copied to a list first, because closing a form
                                ' while enumerating the live collection would change it.
                                For Each Fm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    Fm.Close()
                                Next
                            End Sub
        Tm.Start()
        Return Tm
    End Function

    ''' <summary>
    ''' Problem 1 is 3x+2&gt;3x with answer T; FuteiAndFuno shows that 不定です is the accepted reply to
    ''' T.
    ''' </summary>
    Const Futei As String = "1,3x+2>3x,T"

    <Fact>
    Public Sub ShippedProblemsSolvedToTheEnd()
        ' Each group solves one shipped problem and ends with a side reply or a 不定/不能 answer and
        ' an empty line; the third group divides by -3 and reaches x≧-2 as [7].
        Dim Gamen = Jikko(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "不等式 問題.csv")),
            "[1]の1を移項する", "[3]を2で割る", "[5]が解です", "l", "",
            "[1]に1を足す", "[3]に2を掛ける", "[5]が解です", "r", "",
            "[1]の5を移項する", "[3]の2xを移項する", "[5]を-3で割る", "[7]が解です", "右", "",
            "不定です", "",
            "不能です", "")
        ' Split gives one more piece than there are matches, hence the -1; the three groups ending
        ' in l, r and 右 each earn その通りです。.
        Assert.Equal(3, Split(Gamen, "その通りです。").Length - 1)
        Assert.Contains("　χ ≧ －２   ・・・ [7]", Gamen)
        Assert.Contains("正解です。　すべての数が当てはまりますね。", Gamen)
        Assert.Contains("正解です。　このような数はありませんね。", Gamen)
        Assert.Contains("〈 第 5 問 〉", Gamen)
    End Sub

    <Fact>
    Public Sub AddToBothSides()
        Dim Gamen = Jikko(Futei, "[1]に3を足す", "t", "")
        Assert.Contains("　３χ＋２＋( ３ ) ＞ ３χ＋( ３ )   ・・・ [2]", Gamen)
        Assert.Contains("[ 2 ]式を計算します。", Gamen)
        Assert.Contains("　３χ＋５ ＞ ３χ＋３   ・・・ [3]", Gamen)
        ' MemLeftExp keeps the left side of an expression in plain input form; [3] is the computed
        ' form of [2].
        Assert.Equal("3x+5", MemLeftExp(3, 1))
    End Sub

    <Fact>
    Public Sub SubtractFromBothSides()
        Dim Gamen = Jikko(Futei, "[1]から3を引く", "t", "")
        Assert.Contains("　３χ＋２－( ３ ) ＞ ３χ－( ３ )   ・・・ [2]", Gamen)
        Assert.Contains("　３χ－１ ＞ ３χ－３   ・・・ [3]", Gamen)
    End Sub

    <Fact>
    Public Sub MultiplyAndANegativeFactorReverses()
        Dim Gamen = Jikko(Futei, "[1]を3倍する", "[1]に-2を掛ける", "t", "")
        Assert.Contains("　( ３χ＋２ )×３ ＞ ( ３χ )×３   ・・・ [2]", Gamen)
        Assert.Contains("　９χ＋６ ＞ ９χ   ・・・ [3]", Gamen)
        ' Each order adds two expressions, the written step and its computed form, so the second
        ' order lands on [4] and [5].
        Assert.Contains("　( ３χ＋２ )×( －２ ) ＜ ( ３χ )×( －２ )   ・・・ [4]", Gamen)
        Assert.Contains("　－６χ－４ ＜ －６χ   ・・・ [5]", Gamen)
        ' 元の式の向きは戻っている
        Assert.Equal("＞", MemRelation(1))
    End Sub

    <Fact>
    Public Sub DivideByAFractionAndByANegativeNumber()
        ' Dividing by 3/4 multiplies by 4/3, so 3x becomes 4x and 2 becomes 8/3; dividing by -3
        ' gives -x and -2/3 and turns ＞ into ＜.
        Jikko(Futei, "[1]を3/4で割る", "[1]を-3で割る", "t", "")
        Assert.Equal({"4x+8/3", "＞", "4x"}, {MemLeftExp(3, 1), MemRelation(3), MemRightExp(3, 1)})
        Assert.Equal({"-x-2/3", "＜", "-x"}, {MemLeftExp(5, 1), MemRelation(5), MemRightExp(5, 1)})
    End Sub

    <Fact>
    Public Sub MoveATerm()
        ' 2 is a whole term of 3x+2 and moves, but 5 is not a term, so the second order is
        ' refused.
        Dim Gamen = Jikko(Futei, "[1]の2を移項する", "[1]の5を移項する", "t", "")
        Assert.Contains("　３χ ＞ ３χ－２   ・・・ [2]", Gamen)
        Assert.Contains(" 該当する項がありません。", Gamen)
    End Sub

    <Fact>
    Public Sub Compute()
        ' 2(x+1) expands to 2x+2, and computing [2] again finds nothing to change.
        Dim Gamen = Jikko("1,2(x+1)>2x,T", "[1]を計算する", "[2]を計算する", "t", "")
        Assert.Contains("　２χ＋２ ＞ ２χ   ・・・ [2]", Gamen)
        Assert.Contains(" [ 2 ]式に、計算できる部分はありません。", Gamen)
    End Sub

    <Fact>
    Public Sub AddAndSubtractWholeExpressions()
        ' [1]+[1] is shown as a column sum numbered [2], with its total 6x+4 as [3]; [3]-[1]
        ' brings back 3x+2>3x as [5]; [6] does not exist yet, so the third order is refused.
        Dim Gamen = Jikko(Futei, "[1]に[1]を足す", "[3]から[1]を引く", "[1]に[6]を足す", "t", "")
        Assert.Contains("　　３χ＋２ ＞ ３χ", Gamen)
        Assert.Contains("＋）３χ＋２ ＞ ３χ", Gamen)
        Assert.Contains("――――――――――   ・・・ [2]", Gamen)
        Assert.Contains("　６χ＋４ ＞ ６χ   ・・・ [3]", Gamen)
        Assert.Contains("　３χ＋２ ＞ ３χ   ・・・ [5]", Gamen)
        ' まだない式は足せない
        Assert.Contains(" [ 6 ]式はありません。", Gamen)
    End Sub

    <Fact>
    Public Sub DeclareTheSolutionAndItsSide()
        ' 2x<4 is not yet a solution; after dividing, [3] is accepted with ひだり. 2>x matches x<2,
        ' but r is the wrong side. x>=3 gets 上, which is not understood.
        Dim Gamen = Jikko("1,2x<4,x<2" & vbLf & "2,2>x,x<2" & vbLf & "3,x>=3,x>=3",
            "[1]が解です", "[1]を2で割る", "[3]が解です", "ひだり", "",
            "[1]が解です", "r", "",
            "[1]が解です", "上", "")
        Assert.Contains(" [ 1 ]式は解ではありません。", Gamen)
        Assert.Equal(3, Split(Gamen, "正解です。").Length - 1)
        Assert.Contains("〈 左 〉　その通りです。", Gamen)
        Assert.Contains("残念、左側です。", Gamen)
        Assert.Contains("―――――――●―――――――", Gamen)
        Assert.Contains("[ 上 ] の意味が分かりません。", Gamen)
    End Sub

    <Fact>
    Public Sub FuteiAndFuno()
        ' n is read as 不能 and ふてい as 不定; each problem first gets the wrong one of the two, which
        ' is refused, and then the right one.
        Dim Gamen = Jikko(Futei & vbLf & "2,2x+1<2x-1,N", "n", "ふてい", "", "不定です", "n", "")
        Assert.Contains("< 不能 > ではありません。", Gamen)
        Assert.Contains("正解です。　すべての数が当てはまりますね。", Gamen)
        Assert.Contains("< 不定 > ではありません。", Gamen)
        Assert.Contains("正解です。　このような数はありませんね。", Gamen)
    End Sub

    <Fact>
    Public Sub ListEveryExpression()
        ' list prints each stored expression and the order that made it; [2]c marks [3] as the
        ' computation of [2].
        Dim Gamen = Jikko(Futei, "[1]に3を足す", "list", "t", "")
        Assert.Contains("[ 1 ]  3x+2＞3x: ", Gamen)
        Assert.Contains("[ 2 ]  3x+2+(3)＞3x+(3): [1]に3を足す", Gamen)
        Assert.Contains("[ 3 ]  3x+5＞3x+3: [2]c", Gamen)
    End Sub

    <Fact>
    Public Sub ExitAnsweredNo()
        ' Replying no to the exit question goes back to the problem, so t and "" are still read.
        Dim Gamen = Jikko(Futei, "exit", "no", "t", "")
        Assert.Contains("ここで終わりにしますか( Yes or No )？", Gamen)
        Assert.Contains("続けます！", Gamen)
    End Sub

    <Fact>
    Public Sub InputSwitchShowsTheDialog()
        ' The timer closes the dialog that すけさん opens, so the run continues without a user.
        Dim Tm = TojiruTimer()
        Try
            Dim Gamen = Jikko(Futei, "すけさん", "t", "")
            ' 助さんを閉じると 隠さん が返り、キーボードに戻る
            Assert.Contains(" 次は 隠さん", Gamen)
            Assert.Equal(0, SukeShiyoSW)
        Finally
            Tm.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub StepLimitAgainOrNext()
        Dim Gyo As New List(Of String)
        ' Each block of 15 additions ends in the 30-request message; after x and R, problem 1 is
        ' shown again, and n after the second block moves on to problem 2.
        Gyo.AddRange(Enumerable.Repeat("[1]に1を足す", 15))
        Gyo.AddRange({"x", "R"})
        Gyo.AddRange(Enumerable.Repeat("[1]に1を足す", 15))
        Gyo.AddRange({"n", "t", ""})
        ' Replace turns the leading "1," into "2,", giving an identical second problem.
        Dim Gamen = Jikko(Futei & vbLf & Futei.Replace("1,", "2,"), Gyo.ToArray())
        Assert.Equal(2, Split(Gamen, "依頼回数が予定の 30 回を超えました。").Length - 1)
        Assert.Equal(2, Split(Gamen, "〈 第 1 問 〉").Length - 1)
        Assert.Equal(1, Split(Gamen, "〈 第 2 問 〉").Length - 1)
    End Sub

    <Fact>
    Public Sub Refusals()
        ' The loop only checks that each message appears somewhere, not which input produced it.
        Dim Gamen = Jikko(Futei, "1を足す", "[5]を計算する", "[1]", "[1]に(3を足す", "[1]に[2を足す",
            "[1]に3個を足す", "[1]を3/0で割る", "[1]に2/-3を掛ける", "[1]に(2+x)を掛ける",
            "[1]に[1]を掛ける", "[1]をどうする", "[1]に[a]を代入する", "t", "")
        For Each Message In {" 式の指定がありません。", " [ 5 ]式は、ありません。", " [ 1 ]式への指示がありません。",
                " 指示の括弧()に過不足があります。", " 指示の括弧[ ]に過不足があります。",
                " 指示に、解釈できない文(文字)が含まれています。", " 分母が 0 は計算できません。",
                " 分母に負の数は使えません。分子に付けてください。", " カッコを取って 依頼してみてください。",
                " 式 どうしの 掛け算・割り算 はできません。", " [ 1 ]式への指示が、分かりません。",
                " 該当する [0]式 がありません。"}
            Assert.Contains(Message, Gamen)
        Next
    End Sub

    <Fact>
    Public Sub EndingMessage()
        ' Ending gets a single empty line of input; any further read would throw from Nyuryoku.
        Console.SetIn(New Nyuryoku({""}))
        Dim Gamen As New StringWriter
        Console.SetOut(Gamen)
        Ending()
        Assert.Contains("すべての問題を制覇しました。", Gamen.ToString())
    End Sub
End Class
