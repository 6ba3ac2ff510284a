'ジョブが頼っている規則: 計算、式の形の変換、表示、移項、不等号、答え合わせ、問題ファイル、指示文の解釈
Public Class Kisoku

    <Fact>
    Public Sub CalkExpressionBracketsFractionsLikeTerms()
        ' Like terms are collected after expanding, for example 2(x+1)-3 → 2x+2-3 → 2x-1, and
        ' x/2+x/3 → 5x/6.
        Assert.Equal("2x-1", CalkExpression("(2(x+1)-3)"))
        Assert.Equal("-x/2+2", CalkExpression("(-(x-4)/2)"))
        Assert.Equal("5x/6", CalkExpression("(x/2+x/3)"))
        Assert.Equal("2x/3+2", CalkExpression("(2/3(x+3))"))
        Assert.Equal("2x-3", CalkExpression("(3x+2-x-5)"))
        ' Terms that cancel out give "0", not an empty string.
        Assert.Equal("0", CalkExpression("(x-x)"))
    End Sub

    <Fact>
    Public Sub ForInAndForDisp()
        ' ForIn writes a fraction as a coefficient with a bracket and gives a bare x the
        ' coefficient 1; ForDisp removes the brackets and drops coefficients of [1].
        Assert.Equal("2/3(x)", ForIn("2x/3"))
        Assert.Equal("1/3(2x+1)", ForIn("(2x+1)/3"))
        Assert.Equal("-1/2(x)+1", ForIn("-x/2+1"))
        Assert.Equal("1x", ForIn("x"))
        Assert.Equal("(2x+1)/3", ForDisp("[2x+1]/3"))
        Assert.Equal("2x/3", ForDisp("[2]x/3"))
        Assert.Equal("x+2", ForDisp("[1]x+[1]2"))
    End Sub

    <Fact>
    Public Sub JointHenSThreeRowsForAFraction()
        Dim Shi As String = "", Ka As String = "", Bo As String = ""
        ' Returns 1 when a fraction needs three rows (numerator, bar, denominator), padded with
        ' full-width spaces so the columns align; for 0 only Ka is filled.
        Assert.Equal(1, JointHenS("x/2-1", Shi, Ka, Bo))
        Assert.Equal({"χ　　", "―－１", "２　　"}, {Shi, Ka, Bo})
        Shi = "" : Ka = "" : Bo = ""
        Assert.Equal(0, JointHenS("2x+1", Shi, Ka, Bo))
        Assert.Equal("２χ＋１", Ka)
    End Sub

    <Fact>
    Public Sub IkouMovesWholeTermsOnly()
        Dim L As String = "2x+3", R As String = "5"
        ' A whole matching term moves across with its sign flipped, and False means no term
        ' matched: 3 is not a term of 13x.
        Assert.True(IKOU(L, R, "3"))
        Assert.Equal({"2x", "5-3"}, {L, R})
        L = "2x" : R = "x-1"
        Assert.True(IKOU(L, R, "-1"))
        Assert.Equal({"2x+1", "x"}, {L, R})
        L = "13x" : R = "5"
        Assert.False(IKOU(L, R, "3"))
        L = "x" : R = "2x"
        Assert.True(IKOU(L, R, "x"))
        ' Moving the only term on a side leaves 0 in its place.
        Assert.Equal({"0", "2x-x"}, {L, R})
    End Sub

    <Fact>
    Public Sub HantenFutogoReversesEachRelation()
        ' ＝ has no reverse and gives an empty string.
        Assert.Equal({"≧", "≦", "＞", "＜", ""},
            {HantenFutogo("≦"), HantenFutogo("≧"), HantenFutogo("＜"), HantenFutogo("＞"), HantenFutogo("＝")})
    End Sub

    <Fact>
    Public Sub CompareAnswerInBothOrientations()
        ' 3≧x counts as equal to x≦3 but 3≦x does not, so swapping the sides must also turn the
        ' relation.
        Answer(1) = "x≦3"
        MemLeftExp(1, 1) = "x" : MemRelation(1) = "≦" : MemRightExp(1, 1) = "3"
        MemLeftExp(2, 1) = "3" : MemRelation(2) = "≧" : MemRightExp(2, 1) = "x"
        MemLeftExp(3, 1) = "3" : MemRelation(3) = "≦" : MemRightExp(3, 1) = "x"
        Assert.True(CompareAnswer(1, 1))
        Assert.True(CompareAnswer(2, 1))
        Assert.False(CompareAnswer(3, 1))
    End Sub

    <Fact>
    Public Sub ReadProblemRelationsAndAnswers()
        Dim FileName As String = Path.GetTempFileName()
        File.WriteAllText(FileName, "1,x<=1,x=<1" & vbLf & "2,x=>2,x>=2" & vbLf & "3, 2x + 1 < 5 , x < 2" & vbLf &
            "4,3x+2>3x,T" & vbLf & "5,x>x,N")
        ' =< and => are read as ≦ and ≧, spaces are dropped, and relations become full-width.
        Assert.Equal(6, ReadProblem(FileName))
        Assert.Equal({"x", "≦", "1", "x≦1"}, {ProblemExp(1, 1), ProblemExp(1, 2), ProblemExp(1, 3), Answer(1)})
        Assert.Equal({"x", "≧", "2", "x≧2"}, {ProblemExp(2, 1), ProblemExp(2, 2), ProblemExp(2, 3), Answer(2)})
        Assert.Equal({"2x+1", "＜", "5", "x＜2"}, {ProblemExp(3, 1), ProblemExp(3, 2), ProblemExp(3, 3), Answer(3)})
        Assert.Equal({"＞", "T", "N"}, {ProblemExp(4, 2), Answer(4), Answer(5)})
    End Sub

    <Fact>
    Public Sub ReadProblemSkipsAMalformedRow()
        Dim FileName As String = Path.GetTempFileName()
        ' Row 2 has text after a closing quote; the timer closes the form that appears, and row 3
        ' is stored as problem 2.
        File.WriteAllText(FileName, "1,x<1,x<1" & vbLf & "2,""x>2""z,x>2" & vbLf & "3,x>3,x>3")
        Dim Tm = Jugyo.TojiruTimer()
        Try
            Assert.Equal(3, ReadProblem(FileName))
        Finally
            Tm.Stop()
        End Try
        Assert.Equal({"x＜1", "x＞3"}, {Answer(1), Answer(2)})
    End Sub

    <Fact>
    Public Sub ShippedProblemFile()
        Assert.Equal(6, ReadProblem(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "不等式 問題.csv")))
        Assert.Equal({"＜", "＞", "≦", "＞", "＜"}, Enumerable.Range(1, 5).Select(Function(i) ProblemExp(i, 2)))
        ' Answers are indexed from 1, so Skip(1) lines them up with problems 1 to 5.
        Assert.Equal({"x＜2", "x＞8", "x≧-2", "T", "N"}, Answer.Skip(1).Take(5))
    End Sub

    <Fact>
    Public Sub HelpFileLiesBesideTheProgram()
        ' HelpHtmlFile is a private shared field of Module1, so it is read by reflection.
        Dim HelpHtmlFile = GetType(Form1).Assembly.GetType("Inequality.Module1").GetField("HelpHtmlFile",
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Help As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, HelpHtmlFile))
        Assert.StartsWith("MIME-Version: 1.0", Help)
        For Each Rei In {"[1]に3を足す", "[1]から3を引く", "[1]に3を掛ける", "[1]を3倍する", "[1]を3で割る", "[1]の3を移項する",
                "[1]を計算する", "[2]に[3]を足す", "[5]が解です", "不定です", "不能です", "list", "help", "exit", "sukesan", "kakusan", "bye_now"}
            Assert.Contains(Rei, Help)
        Next
    End Sub

    <Fact>
    Public Sub TransOrderWordTable()
        Dim No As Integer
        ' TransOrder rewrites the order as symbols and puts the expression number in No; in
        ' additions and subtractions, an operand written after the target is wrapped as (3).
        Assert.Equal("[1]+(3)", TransOrder("[1]に3を足す", No))
        Assert.Equal(1, No)
        Assert.Equal("[1]+(3)", TransOrder("[1]に3をたす", No))
        Assert.Equal("[1]+3", TransOrder("3を[1]に足す", No))
        Assert.Equal("[2]-(3)", TransOrder("[2]から3をひく", No))
        Assert.Equal(2, No)
        Assert.Equal("[1]*3", TransOrder("[1]に3をかける", No))
        Assert.Equal("[1]*3", TransOrder("[1]×3", No))
        Assert.Equal("[1]*3", TransOrder("[1]を3倍する", No))
        Assert.Equal("[1]/3", TransOrder("[1]を3でわる", No))
        Assert.Equal("[1]/3", TransOrder("[1]÷3", No))
        ' 移項, 計算 and 解です become the letters M, C and S after the number.
        Assert.Equal("[1]M3", TransOrder("[1]の3を移項する", No))
        Assert.Equal("[2]C", TransOrder("[2]式を計算する。", No))
        Assert.Equal("[3]S", TransOrder("[3] 式が解です。", No))
        ' 式の番号がなければ、そのまま返して InnerCommandTest に断らせる
        Assert.Equal("1を+", TransOrder("1を足す", No))
        Assert.Equal(0, No)
    End Sub
End Class
