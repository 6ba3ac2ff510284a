''' <summary>
''' Console tutor for solving inequalities step by step: problems and their answers come from a CSV
''' file, and the learner solves each one with commands such as adding to both sides, multiplying,
''' moving a term or computing. Each accepted step fills a numbered slot with a display form and an
''' internal form, usually followed by a slot with its computed form. Commands pass through
''' TransOrder, SpecialOrder, BunriCommand, InnerCommandTest and CommandWork in that order.
''' Computation turns a side into +num letters/den terms, distributes and collects them, then turns
''' them back, while the display code spreads fractions over three console rows.
''' </summary>
Module Module1
    ''' <summary>
    ''' Main reads this only after Openning has shown the start form, and nothing in this module
    ''' assigns it. WindowTitle scans it for a backslash, so it is expected to hold a path.
    ''' </summary>
    Public DataFileName As String      '読み込むデータファイル名
    Public MyFolder_Val As String = "."          'カレントディレクトリ
    ''' <summary>
    ''' MainCalk warns when MaxShikiNo reaches 25 and stops taking steps once it passes this value.
    ''' InitMemory clears slots 1 to Tekazu + 1.
    ''' </summary>
    Const Tekazu As Integer = 30       '作成式の最大数 (式番号を指す)
    ''' <summary>
    ''' Caps both how many CSV rows ReadProblem keeps and how many problems MainCalk presents. The
    ''' list command in SpecialOrder also uses it as the cursor column where each recorded command
    ''' is printed.
    ''' </summary>
    Const ProbKazu As Integer = 50     '1度の実行で、実際に出題する数
    ''' <summary>
    ''' Main sets it to ReadProblem's result minus 1, because ReadProblem returns the index of the
    ''' next unfilled row rather than the count.
    ''' </summary>
    Public ProblemMaxNum As Integer    '問題の数を数える用
    Dim HelpHtmlFile As String = "不等式 Help.mht"
    Const MojiColor As Integer = 15     '文字色  (白)
    Const BackChColor As Integer = 1    '背景色  (紺)
    Const PromptColor As Integer = 11   '催促カーソル色 (水)
    Const AttentColor As Integer = 14   '注意書き色   (黄)
    Const ResultColor As Integer = 14   '出力(正否)色 (黄)
    Const ErrorColor As Integer = 13    'エラーメッセージ色 (紫)

    ''' <summary>
    ''' Next free expression slot of the current problem. MainCalk resets it to 2 because
    ''' MondaiHyoji stores the problem itself as slot 1, and CommandWork can move it forward through
    ''' its ByRef parameter.
    ''' </summary>
    Public MaxShikiNo As Integer             '最大の式番号
    ''' <summary>
    ''' When SukeShiyoSW is 1, MainCalk copies the command from here after each Dialog2 window
    ''' closes.
    ''' </summary>
    Public WindowCommand As String

    '内部表現の左辺・右辺　表示式 (1:表示式 2:内部式)
    Public MemLeftExp(33, 2) As String
    ''' <summary>
    ''' Indexed by expression number, from 1 upward. Index 33 is Tekazu + 3, the highest slot a
    ''' step writes; InitMemory clears up to Tekazu + 1.
    ''' </summary>
    Public MemRelation(33) As String
    ''' <summary>
    ''' Same layout as MemLeftExp: column 1 holds the display form made by ForDisp and column 2 the
    ''' internal form made by ForIn. HozonExp fills both columns and InitMemory only blanks them.
    ''' </summary>
    Public MemRightExp(33, 2) As String
    ''' <summary>
    ''' The normalized command text for each slot, printed beside each expression by the list
    ''' command. InnerCommandTest blanks the entry when a command is rejected.
    ''' </summary>
    Public MemCommand(33) As String
    ''' <summary>
    ''' Row n is problem n as read by ReadProblem: column 1 is the left side, column 2 the
    ''' full-width relation sign, and column 3 the right side. Rows run from 1 to at most ProbKazu.
    ''' </summary>
    Public ProblemExp(51, 3) As String
    ''' <summary>
    ''' The expected solution of problem n. It is either a full-width inequality such as x＜3 built
    ''' by ReadProblem, or a single T (every number fits) or N (no number fits).
    ''' </summary>
    Public Answer(51) As String
    ''' <summary>
    ''' With 1, MainCalk reads commands through the Dialog2 window; with 0, through
    ''' Console.ReadLine. SpecialOrder switches between the two.
    ''' </summary>
    Public SukeShiyoSW = 1
    Public DB1Top = 30, DB1Left = 400
    Public DB2Top = 100, DB2Left = 800
    ''' <summary>
    ''' Debug switches. The first two make BunsuShikiTukuri and ForIn print which layout branch
    ''' handled each term, and the last two make Display print each stored slot. All start False,
    ''' and nothing in this module sets them.
    ''' </summary>
    Public DispCalkRoadHyoji As Boolean = False
    Public DispCalkRoadInner As Boolean = False
    Public DispExpresion As Boolean = False
    Public DispInnerExpresion As Boolean = False

    ''' <summary>
    ''' Runs the session in order: intro and start form, problem loading, window title, the problem
    ''' loop, then the closing message. Ending is skipped when a command reaches End first, which
    ''' happens with exit answered yes, with bye_now, or on a number overflow.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Openning()
        ProblemMaxNum = ReadProblem(DataFileName) - 1
        WindowTitle(DataFileName)
        MainCalk()
        Ending()
    End Sub

    ''' <summary>
    ''' Sizes and titles the console, prints the banner and shows the start form modally. The
    ''' colours are set only after the form closes, and Console.Clear then paints the whole window
    ''' in the new dark blue background.
    ''' </summary>
    Public Sub Openning()
        Try
            Console.WindowHeight = Console.LargestWindowHeight - 20
            Console.SetWindowSize(80, 40)
        Catch ex As NotSupportedException
            '大きさを変えられない端末では、そのままの大きさで続ける
        End Try
        ' Typed as Object, so the ShowDialog call below is resolved at run time.
        Dim StartForm As Object = New Form1()
        Console.Title = "不等式 の 依頼 受 くん V1.01"
        Console.WriteLine()
        Console.WriteLine("  # ## # # # # # # # # # # # # # # # # # ## #")
        Console.WriteLine("   ##                                     ##")
        Console.WriteLine("    #      　　不等式 を 解く             #")
        Console.WriteLine("   #                                       #")
        Console.WriteLine("    #              2018.4   Ver 1.00      #")
        Console.WriteLine("   ##                                     ##")
        Console.Write("  # ## # # # # # # # # # # # # # # # # # ## #")
        StartForm.showdialog()
        Console.BackgroundColor = ConsoleColor.DarkBlue
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
    End Sub

    Public Sub Ending()
        Console.ForegroundColor = ConsoleColor.White
        Console.WriteLine(vbCrLf & vbCrLf & "　**********************************************************************" & vbCrLf)
        Console.WriteLine("　　　すべての問題を制覇しました。" & vbCrLf)
        Console.WriteLine("　　ここまで取り組んでいただき、ありがとうございます。" & vbCrLf)
        Console.WriteLine("　　不等式の解き方を身近に感じていただけたら、嬉しいかぎりです。" & vbCrLf)
        Console.WriteLine("    私への指示に慣れていただけたことは、素晴らしい理解力です。" & vbCrLf)
        Console.WriteLine("　　　機会があれば　またお付き合いください。　・・・・・ ")
        Console.Write(vbCrLf & "　**********************************************************************" & vbCrLf & "  ")
        ' Waits for Enter so the farewell stays on screen before Main returns.
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' Runs every problem. The outer loop picks the problem and resets the slots, and the inner
    ''' loop reads one command per pass and sends it through TransOrder, SpecialOrder, BunriCommand,
    ''' InnerCommandTest and CommandWork. CommandWork leaves the step in slot MaxShikiNo and its
    ''' computed form in the slot after it.
    ''' </summary>
    Public Sub MainCalk()
        Dim Comm As String, Command As String
        Dim PlobNo As Integer, ShikiNoFront As Integer
        ' One dialog object is reused for every prompt of every problem.
        Dim Dlg As Object = New Dialog2()
        PlobNo = 0
        Command = ""
        Comm = ""
        Do
            PlobNo = PlobNo + 1
            ' Stops after ProbKazu problems or after the last row ReadProblem loaded, whichever
            ' comes first.
            If PlobNo > ProbKazu Or PlobNo > ProblemMaxNum Then Exit Do
            ' Blanks slots 1 to 31 so expressions of the previous problem are not listed with the
            ' new one.
            InitMemory(Tekazu)
            Console.Clear()
            MondaiHyoji(PlobNo)
            ' Slot 1 already holds the problem, stored by MondaiHyoji.
            MaxShikiNo = 2
            Do
                Console.ForegroundColor = ConsoleColor.Yellow
                ' The test is for equality, so the warning prints at most once. It does not print
                ' at all when a two-slot step jumps from 24 to 26.
                If MaxShikiNo = 25 Then
                    Console.WriteLine("もう数回で依頼受付の予定の " & Tekazu & " 回を超えます。")
                    Console.WriteLine("　慌てさせて ごめんなさい。")
                End If
                ' Past Tekazu steps the problem stops taking commands. The Mem arrays end at index
                ' 33.
                If MaxShikiNo > Tekazu Then
                    Console.WriteLine(vbCrLf & "依頼回数が予定の " & Tekazu & " 回を超えました。" & vbCrLf)
                    Dim Kotae As String
                    Do
                        Console.Write("　もう一度挑戦しましょうか(R) 　次の問題へ進みましょうか(N) ? > ")
                        Console.ForegroundColor = ConsoleColor.White
                        Kotae = Console.ReadLine
                    Loop Until Kotae = "R" Or Kotae = "r" Or Kotae = "N" Or Kotae = "n"
                    ' N leaves the inner loop, and the outer loop moves on to the next problem.
                    If Kotae = "N" Or Kotae = "n" Then
                        MaxShikiNo = 1
                        Exit Do
                    End If
                    ' R steps PlobNo back so the outer loop's increment lands on the same problem,
                    ' which is then reset and shown again.
                    PlobNo = PlobNo - 1
                    MaxShikiNo = 1
                    Exit Do
                End If
                ' Prompts until a non-empty command arrives. With the dialog, an empty
                ' WindowCommand simply shows the dialog again.
                Do
                    Console.ForegroundColor = ConsoleColor.Cyan
                    Console.Write(vbCrLf & " 次は ")
                    If SukeShiyoSW = 0 Then
                        Console.ForegroundColor = ConsoleColor.White
                        Command = Console.ReadLine
                        If Command = "" Then
                            Console.ForegroundColor = ConsoleColor.Yellow
                            Console.WriteLine("　　　指示をしてください。")
                        End If
                    Else
                        Dlg.ShowDialog()
                        Command = WindowCommand
                        Console.ForegroundColor = ConsoleColor.Gray
                        Console.WriteLine(Command)
                    End If
                Loop While Command = ""
                ' Lowercases the command, turns full-width characters into half-width and removes
                ' spaces, so ［１］＋３ and [1]+ 3 are stored alike in MemCommand for list.
                Command = TransForm(StrConv(Command, VbStrConv.Lowercase Or VbStrConv.Narrow), " ", "", 1)
                MemCommand(MaxShikiNo) = Command
                ' TransOrder rewrites Japanese phrasing into the internal [n]op form; for example,
                ' [1]式に3を足す becomes [1]+(3). BunriCommand below derives the slot number again,
                ' together with Comm.
                Command = TransOrder(Command, ShikiNoFront)
                ' True means a session command such as list, help or exit was handled, and nothing
                ' else runs this pass. 不定 and 不能 come back rewritten as [1]T and [1]N and go on as
                ' ordinary commands.
                If Not SpecialOrder(Command, MaxShikiNo) Then
                    ' ShikiNoFront gets n and Comm gets the rest with its first letter uppercased,
                    ' so [2]m3x yields 2 and M3x for CommandWork's Select.
                    BunriCommand(Command, ShikiNoFront, Comm)
                    If InnerCommandTest(Command, ShikiNoFront, Comm, MaxShikiNo) Then
                        ' True only when S, T or N confirmed the answer and the learner pressed
                        ' Enter, so leaving the inner loop moves on to the next problem.
                        If CommandWork(PlobNo, MaxShikiNo, Command, ShikiNoFront, Comm) Then Exit Do
                        ' Comm is blank after an expression-plus-expression step, which
                        ' ShikinoKaGen has already shown, or after a wrong S, T or N claim. It is
                        ' Error after a refused step. Only the remaining successful steps are
                        ' shown and counted here.
                        If Comm <> "" And Comm <> "Error" Then
                            ShikiHyoji(MaxShikiNo, MemLeftExp(MaxShikiNo, 1), MemRelation(MaxShikiNo), MemRightExp(MaxShikiNo, 1))
                            ' Runs the same command again into slots MaxShikiNo + 2 and + 3;
                            ' MaxShikiNo is at most 30 here, which is why the arrays reach index
                            ' 33. Each run with a negative multiplier or divisor flips the
                            ' relation of the source slot, so after this second run that slot has
                            ' its original sign again.
                            CommandWork(PlobNo, MaxShikiNo + 2, Command, ShikiNoFront, Comm)
                            ' Slot MaxShikiNo + 1 holds the computed form of the step. When it
                            ' differs on either side, it is shown as an extra step recorded as
                            ' [n]c, so one command advances the count by two. Example: x+2＜5 with
                            ' -2 is stored as x+2-2＜5-2 and computed to x＜3.
                            If MemLeftExp(MaxShikiNo, 1) <> MemLeftExp(MaxShikiNo + 1, 1) Or _
                                MemRightExp(MaxShikiNo, 1) <> MemRightExp(MaxShikiNo + 1, 1) Then
                                Console.ForegroundColor = ConsoleColor.Yellow
                                Console.WriteLine(vbCrLf & "[ " & MaxShikiNo & " ]式を計算します。")
                                MaxShikiNo = MaxShikiNo + 1
                                MemCommand(MaxShikiNo) = "[" & MaxShikiNo - 1 & "]c"
                                Console.ForegroundColor = ConsoleColor.White
                                ShikiHyoji(MaxShikiNo, MemLeftExp(MaxShikiNo, 1), _
                                    MemRelation(MaxShikiNo - 1), MemRightExp(MaxShikiNo, 1))
                            End If
                            MaxShikiNo = MaxShikiNo + 1
                        End If
                    End If
                End If
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Carries out one checked command on slot ShikiNoFront and writes the step into slot i. Number
    ''' operands for + and - are appended to both sides, * and / wrap each side, M moves a term, C
    ''' computes, and S, T and N compare with Answer. Whatever branch ran, the final lines compute
    ''' the slot i then current into slot i + 1. Returns True only for a correct S, T or N claim. i
    ''' is MainCalk's MaxShikiNo, passed by reference.
    ''' </summary>
    Public Function CommandWork(ByVal PlobNo As Integer, ByRef i As Integer, _
                    ByRef Command As String, _
                    ByVal ShikiNoFront As Integer, _
                    ByRef Comm As String) As Boolean
        Dim LKg As String, RKg As String, LBKg As String
        Dim RBKg As String, Enzan As String
        Dim LBKg2 As String, RBKg2 As String
        Dim spkNum As String
        Dim KariComm As String, KariShikiNo As Integer
        Dim iMkc As Integer
        CommandWork = False
        Console.ForegroundColor = ConsoleColor.Yellow
        ' BunriCommand uppercased Comm's first letter, so the letters M, C, S, T and N here also
        ' match lowercase input.
        Select Case Left(Comm, 1)
            Case "+", "-"   '足し算 引き算
                iMkc = InStr(Comm, "[")
                ' A [ after the sign means another expression is added or subtracted, as in +[2].
                If iMkc > 0 Then     '―――式を足す・引く
                    '後ろは [数字] だけのはずだ
                    spkNum = Mid(Comm, iMkc + 1, _
                        InStr(Comm, "]") - iMkc - 1)
                    ' The number inside "[ ]" must be all digits and lie between 1 and i - 1,
                    ' since i is the next free slot.
                    KariComm = spkNum
                    CheckOperatorNum(KariComm)
                    KariShikiNo = Val(spkNum)
                    If 0 < KariShikiNo And KariShikiNo < i _
                    And KariComm = "" Then
                        ' ShikinoKaGen writes the combined step into slot i and its computed form
                        ' into i + 1, advancing i once itself. With the increment below,
                        ' MainCalk's count moves past both slots. Comm is cleared so MainCalk does
                        ' not show the step a second time.
                        ShikinoKaGen(i, ShikiNoFront, Comm)
                        MemCommand(i) = "[" & i - 1 & "]" & "c"
                        i = i + 1
                        Comm = ""
                    Else
                        Console.ForegroundColor = ConsoleColor.Yellow
                        Console.WriteLine(" [ " & spkNum & " ]式はありません。")
                        Comm = "Error"
                    End If
                Else
                    ' Adding or subtracting a number: MakeDispShiki appends +n or -n to the
                    ' display copies, MakeInnerShiki appends +(n) or -(n) to the internal copies,
                    ' and the relation is carried over unchanged.
                    LKg = MemLeftExp(ShikiNoFront, 1) : LBKg = MemLeftExp(ShikiNoFront, 2)
                    RKg = MemRightExp(ShikiNoFront, 1) : RBKg = MemRightExp(ShikiNoFront, 2)
                    MakeDispShiki(LKg, RKg, Comm)
                    MakeInnerShiki(LBKg, "=", RBKg, Comm)
                    HozonExp(i, LKg, RKg, MemRelation(ShikiNoFront), _
                        LBKg, RBKg)
                End If
            Case "*", "/"  '掛け算 割り算
                ' Multiplying or dividing by another expression, written [n], is refused.
                If InStr(Comm, "[") = 0 Then  '式を掛け合わせることは出来ない
                    LKg = MemLeftExp(ShikiNoFront, 1)
                    ' A display side that still contains × or ÷ is an uncomputed multiplication
                    ' step, so the following slot is used instead, where the end of CommandWork
                    ' stored its computed form. For example, a slot showing (x+1)×2 is replaced by
                    ' the next slot, showing 2x+2.
                    If InStr(LKg, "×") > 0 Or InStr(LKg, "÷") > 0 Then
                        ShikiNoFront = ShikiNoFront + 1
                        LKg = MemLeftExp(ShikiNoFront, 1)
                    End If
                    ' The brackets around the operand are dropped, so *(-2) becomes *-2 and the
                    ' sign test below can look at the second character.
                    Comm = TransForm(Comm, "(", "", 1)
                    Comm = TransForm(Comm, ")", "", 1)
                    RKg = MemRightExp(ShikiNoFront, 1)
                    MakeDispShiki(LKg, RKg, Comm)
                    Dim BoPoint As Integer = InStr(2, Comm, "/")
                    ' Accepts a single number or one fraction, such as *3, *2/3, /3 or /2/3: at
                    ' most one more / and no second *.
                    If ((Left(Comm, 1) = "/" Or Left(Comm, 1) = "*") And _
                        (BoPoint = InStrRev(Comm, "/") Or BoPoint = 0) _
                        And InStr(2, Comm, "*") = 0) Then
                        ' Dividing by a fraction becomes multiplying by its reciprocal, with the
                        ' sign kept in front: /2/3 gives *3/2, and /-2/3 gives *-3/2.
                        If BoPoint > 0 And Left(Comm, 1) = "/" Then
                            Dim KariKae As String
                            KariKae = Mid(Comm, 2, 1)
                            If KariKae = "-" Or KariKae = "+" Then
                                Comm = "*" & Mid(Comm, 2, 1) & _
                                    Right(Comm, Len(Comm) - BoPoint) & _
                                    "/" & Mid(Comm, 3, BoPoint - 3)
                            Else
                                Comm = "*" & _
                                Right(Comm, Len(Comm) - BoPoint) & _
                                "/" & Mid(Comm, 2, BoPoint - 2)
                            End If
                        End If
                        LBKg2 = MemLeftExp(ShikiNoFront, 2)
                        Enzan = MemRelation(ShikiNoFront)
                        ' A negative multiplier reverses the inequality. The new sign is also
                        ' written back to the source slot, because the final computation reads
                        ' MemRelation(ShikiNoFront).
                        If Mid(Comm, 2, 1) = "-" Then Enzan = HantenFutogo(Enzan) : MemRelation(ShikiNoFront) = Enzan
                        RBKg2 = MemRightExp(ShikiNoFront, 2)
                        MakeInnerShiki(LBKg2, Enzan, RBKg2, Comm)
                        HozonExp(i, LKg, RKg, Enzan, LBKg2, RBKg2)
                    Else
                        Console.ForegroundColor = ConsoleColor.Yellow
                        Console.WriteLine(" 掛け算・割り算する数の解釈ができません。")
                        Comm = "Error"
                    End If
                Else
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine(" 式 どうしの 掛け算・割り算 はできません。")
                    Comm = "Error"
                End If
            Case "M"   '[M]　移項
                ' Both sides are first passed through ForDisp and ForIn so that the term to move
                ' can be found as plain text.
                LKg = ForDisp(MemLeftExp(ShikiNoFront, 1)) : LBKg = ForIn(MemLeftExp(ShikiNoFront, 2))
                RKg = ForDisp(MemRightExp(ShikiNoFront, 1)) : RBKg = ForIn(MemRightExp(ShikiNoFront, 2))
                ' IKOU looks for the term on the left first, then on the right, and moves it
                ' across with its sign flipped. False means the term occurs as a whole term on
                ' neither side.
                If Not IKOU(LKg, RKg, Right(Comm, Len(Comm) - 1)) Then
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine(" 該当する項がありません。")
                    Comm = "Error"
                Else
                    Enzan = MemRelation(ShikiNoFront)
                    ' The internal sides are rebuilt from the moved display sides, replacing the
                    ' ones computed above.
                    LBKg = ForIn(LKg)    '左辺  内部式に
                    RBKg = ForIn(RKg)    '右辺  内部式に
                    HozonExp(i, LKg, RKg, Enzan, LBKg, RBKg)
                End If
            Case "C"
                ' Computes both internal sides and stores each result as both the display and the
                ' internal form. If the result matches the source's display form, there is nothing
                ' to compute, and Error keeps MainCalk from counting the step.
                LKg = CalkExpression("(" & MemLeftExp(ShikiNoFront, 2) & ")")
                Enzan = MemRelation(ShikiNoFront)
                RKg = CalkExpression("(" & MemRightExp(ShikiNoFront, 2) & ")")
                HozonExp(i, LKg, RKg, Enzan, LKg, RKg)
                If LKg = MemLeftExp(ShikiNoFront, 1) And _
                    RKg = MemRightExp(ShikiNoFront, 1) Then
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine(" [ " & ShikiNoFront & " ]式に、計算できる部分はありません。")
                    Comm = "Error"
                End If
            Case "S"
                ' CompareAnswer checks the source's display text against Answer(PlobNo) in either
                ' orientation. On a match, Sucyokusen asks for the side of the number line before
                ' the next-problem prompt.
                If CompareAnswer(ShikiNoFront, PlobNo) Then
                    Sucyokusen(Answer(PlobNo))
                    SeikaiHyoji(PlobNo)
                    Console.ForegroundColor = ConsoleColor.White
                    Command = Console.ReadLine
                    '[Enter] ... 次の問題を要求
                    If StrConv(Command, VbStrConv.Lowercase Or VbStrConv.Narrow) = "bye_now" Then End
                    CommandWork = True
                Else
                    Console.ForegroundColor = ConsoleColor.Magenta
                    Console.WriteLine(" [ " & ShikiNoFront & " ]式は解ではありません。")
                    Comm = ""
                End If
            Case "T"
                ' Only a T at the end of Answer marks a problem whose solution is every number.
                If (Right(Answer(PlobNo), 1) = "T") Then
                    Console.WriteLine(vbCrLf & _
                      "  正解です。　すべての数が当てはまりますね。")
                    SeikaiHyoji(PlobNo)
                    Console.ForegroundColor = ConsoleColor.White
                    Command = Console.ReadLine
                    If StrConv(Command, VbStrConv.Lowercase Or VbStrConv.Narrow) = "bye_now" Then End
                    CommandWork = True
                Else
                    Console.ForegroundColor = ConsoleColor.Magenta
                    Console.WriteLine("　この方程式は、< 不定 > ではありません。")
                    Comm = ""
                End If
            Case "N"
                ' Only an N at the end of Answer marks a problem that no number satisfies.
                If (Right(Answer(PlobNo), 1) = "N") Then
                    Console.WriteLine(vbCrLf & _
                       "  正解です。　このような数はありませんね。")
                    SeikaiHyoji(PlobNo)
                    Console.ForegroundColor = ConsoleColor.White
                    Command = Console.ReadLine
                    If StrConv(Command, VbStrConv.Lowercase Or VbStrConv.Narrow) = "bye_now" Then End
                    CommandWork = True
                Else
                    Console.ForegroundColor = ConsoleColor.Magenta
                    Console.WriteLine("　この方程式は、< 不能 > ではありません。")
                    Comm = ""
                End If
            Case Else
                Console.ForegroundColor = ConsoleColor.Magenta
                Console.WriteLine(" [ " & ShikiNoFront & " ]式への指示が、分かりません。")
                Comm = "Error"
        End Select
        ' Runs after every branch, errors included: the internal form of slot i is computed and
        ' stored in slot i + 1 with the source's relation. MainCalk compares these two slots to
        ' decide whether a separate computed step is shown.
        LKg = CalkExpression("(" & MemLeftExp(i, 2) & ")")
        Enzan = MemRelation(ShikiNoFront)
        RKg = CalkExpression("(" & MemRightExp(i, 2) & ")")
        HozonExp(i + 1, LKg, RKg, Enzan, LKg, RKg)
    End Function
    '不等号の向きを反転して返す
    Public Function HantenFutogo(ByVal Futogo As String) As String
        ' Any other input, including an empty string, gives an empty string.
        HantenFutogo = ""
        Select Case Futogo
            Case "≦" : HantenFutogo = "≧"
            Case "≧" : HantenFutogo = "≦"
            Case "＜" : HantenFutogo = "＞"
            Case "＞" : HantenFutogo = "＜"
        End Select
    End Function

    '指示文の中にある、式番号の表現を整理
    '・小文字、半角にし、空白を取り除く
    Public Function TransOrder(ByVal Command As String, _
           ByRef ShikiNo As Integer) As String

        ' Turns a learner's sentence into command form. The text is lowercased and made
        ' half-width, spaces and separators are removed, 倍する becomes a multiplication, the words
        ' in Tw are replaced by operator letters, and MakeInnerOrder puts the operand behind the
        ' operator. Example: [1]を2倍する becomes [1]へ2をかける, then [1]へ2を*, then [1]*2. ShikiNo
        ' receives the number in the leading brackets, or 0.
        Dim i As Integer, S As String, ss3(6) As String
        Dim Tw(23, 2) As String

        ' These separators and spaces are deleted outright. の両辺 is deleted as well, so 式の両辺に and
        ' 式に read alike.
        ss3(1) = "｡" : ss3(2) = "," : ss3(3) = " "
        ss3(4) = "､" : ss3(5) = "." : ss3(6) = "の両辺"
        '「式の 」ではなく、「式」と 発声する場合
        Tw(1, 1) = "]式" : Tw(1, 2) = "]"
        ' Replacement follows the table order, so longer phrases come before their own beginnings:
        ' 移項する before 移項, and 解である before 解. In the other order, 移項する would become M followed by a
        ' leftover する.
        Tw(2, 1) = "移項する" : Tw(2, 2) = "M"
        Tw(3, 1) = "移項" : Tw(3, 2) = "M"
        Tw(4, 1) = "代入する" : Tw(4, 2) = "I"
        Tw(5, 1) = "代入" : Tw(5, 2) = "I"
        ' Particles become the markers MakeInnerOrder looks for: に becomes へ, and から and より become
        ' よ. Every に in the command is changed, not only the particle.
        Tw(6, 1) = "に" : Tw(6, 2) = "へ"
        Tw(7, 1) = "から" : Tw(7, 2) = "よ"
        Tw(8, 1) = "より" : Tw(8, 2) = "よ"
        Tw(9, 1) = "解である" : Tw(9, 2) = "S"
        Tw(10, 1) = "解です" : Tw(10, 2) = "S"
        Tw(11, 1) = "解" : Tw(11, 2) = "S"

        Tw(12, 1) = "計算する" : Tw(12, 2) = "C"
        Tw(13, 1) = "計算" : Tw(13, 2) = "C"

        Tw(14, 1) = "足す" : Tw(14, 2) = "+"
        Tw(15, 1) = "引く" : Tw(15, 2) = "-"
        Tw(16, 1) = "掛ける" : Tw(16, 2) = "*"
        Tw(17, 1) = "割る" : Tw(17, 2) = "/"
        Tw(18, 1) = "たす" : Tw(18, 2) = "+"
        Tw(19, 1) = "ひく" : Tw(19, 2) = "-"
        Tw(20, 1) = "かける" : Tw(20, 2) = "*"
        Tw(21, 1) = "わる" : Tw(21, 2) = "/"
        Tw(22, 1) = "×" : Tw(22, 2) = "*"
        Tw(23, 1) = "÷" : Tw(23, 2) = "/"


        Command = StrConv(Command, VbStrConv.Lowercase Or VbStrConv.Narrow)
        Command = TransForm(Command, " ", "", 1)
        For i = 1 To 6
            Command = TransForm2(Command, ss3(i), "", 1)
        Next
        '------------その他の語とその戻し
        '       "倍する = をかける"
        Command = SpecialTransBai(Command, "倍する", "をかける", "を", "へ")
        Command = SpecialTransBai(Command, "ばいする", "をかける", "を", "へ")

        For i = 1 To 23  '処置する命令文の数
            Command = TransForm2(Command, Tw(i, 1), Tw(i, 2), 1)
        Next
        '------------------------
        Command = MakeInnerOrder(Command)
        '------------------------
        i = InStr(2, Command, "]")
        If i = 0 Then
            ShikiNo = 0
        Else
            If Left(Command, 1) = "[" Then
                ShikiNo = Val(Mid(Command, 2, i - 2))
            Else
                ShikiNo = 0
            End If
        End If
        S = Right(Command, Len(Command) - i)
        If Len(S) > 0 Then
            S = StrConv(Left(S, 1), VbStrConv.Uppercase) & Right(S, Len(S) - 1)
        End If
        TransOrder = Command
    End Function

    ''' <summary>
    ''' The operator letter at the end chooses the markers. + and * take the expression before へ and
    ''' the operand before を; - uses よ; / has the expression before を and the operand before で; M
    ''' uses の; S and C only drop their particle. Examples: [1]を3で/ becomes [1]/3, and [1]がS becomes
    ''' [1]S. Text ending in anything else is returned as it is.
    ''' </summary>
    Public Function MakeInnerOrder(ByVal Command As String) As String
        Dim rr As String
        rr = Right(Command, 1)
        Select Case rr
            Case "+"
                Command = TransOrderForm(Command, "へ", "を", "+")
            Case "-"
                Command = TransOrderForm(Command, "よ", "を", "-")
            Case "*"
                Command = TransOrderForm(Command, "へ", "を", "*")
            Case "/"
                Command = TransOrderForm(Command, "を", "で", "/")
            Case "M", "m"
                Command = TransOrderForm(Command, "の", "を", "M")
            Case "I", "i"
                Command = TransOrderForm(Command, "へ", "を", "I")
            Case "S", "s"
                Command = TransOrderForm0(Command, "が", "S")
            Case "C", "c"
                Command = TransOrderForm0(Command, "を", "C")
        End Select
        MakeInnerOrder = Command
    End Function
    ''' <summary>
    ''' m1 marks the expression and m2 the operand. With m1 first, "[1]へ3を+" gives "[1]+(3)"; for +
    ''' and - the operand is bracketed so that it keeps its own sign. With m2 first, "3を[1]へ+" gives
    ''' "[1]+3". Without both markers the text is returned unchanged.
    ''' </summary>
    Public Function TransOrderForm(ByVal ss As String, ByVal m1 As String, _
            ByVal m2 As String, ByVal Comm As String) As String
        Dim i1 As Integer, i2 As Integer, ss0 As String
        Dim ss3 As String
        i1 = InStr(1, ss, m1) : i2 = InStr(1, ss, m2)
        If i1 = 0 Or i2 = 0 Then
            TransOrderForm = ss
        Else
            If i1 < i2 Then
                ss0 = Mid(ss, i1 + 1, i2 - i1 - 1)
                If Comm = "+" Or Comm = "-" Then
                    ss3 = Left(ss, i1 - 1) & Comm & "(" & ss0 & ")"
                Else
                    ss3 = Left(ss, i1 - 1) & Comm & ss0
                End If
            Else
                ss3 = Mid(ss, i2 + 1, i1 - i2 - 1) & Comm & Left(ss, i2 - 1)
            End If
            TransOrderForm = ss3
        End If
    End Function
    ''' <summary>
    ''' Keeps the text before the first m1 and appends Comm, so [1]をC becomes [1]C. Without m1 the
    ''' text is returned as it is.
    ''' </summary>
    Public Function TransOrderForm0(ByVal ss As String, ByVal m1 As String, _
            ByVal Comm As String) As String
        Dim i1 As Integer
        i1 = InStr(1, ss, m1)
        If i1 > 0 Then
            Return Left(ss, i1 - 1) & Comm
        Else
            Return ss
        End If
    End Function
    ''' <summary>
    ''' Follows the same replacement rule as TransForm: each occurrence from position i on is
    ''' replaced once, from left to right.
    ''' </summary>
    Public Function TransForm2(ByVal ss As String, ByVal Moto As String, _
            ByVal Kae As String, ByVal i As Integer) As String
        Dim x As Integer, MotoLen As Integer, KaeLen As Integer
        MotoLen = Len(Moto) : KaeLen = Len(Kae)
        Do
            x = InStr(i, ss, Moto)
            If x = 0 Then Exit Do
            ss = Left(ss, x - 1) & Kae & Right(ss, Len(ss) - MotoLen - x + 1)
            i = x + KaeLen
        Loop While Len(ss) >= i
        Return ss
    End Function
    '       "倍する = をかける"
    '置換後の Command を返す
    Public Function SpecialTransBai(ByVal Command As String, _
            ByVal SpecialChar As String, ByVal ToChar As String, _
            ByVal SubChr As String, ByVal ToSubChr As String)
        ' Returns Command unchanged when SpecialChar does not occur in it.
        Dim i As Integer
        i = InStr(1, Command, SpecialChar)
        If i > 0 Then
            Command = TransForm2(Command, SubChr, ToSubChr, 1)
            Command = TransForm2(Command, SpecialChar, ToChar, 1)
        End If
        Return Command
    End Function
    '演算子の判定  解釈できない文(文字)がある場合 真を返す
    Public Function CheckOperator(ByVal ss As String) As Boolean
        ' True when anything remains after removing digits, the letters a to z, + - * / and both
        ' kinds of bracket. For example, 3x+1 gives False and 3x% gives True.
        ss = StrConv(ss, VbStrConv.Lowercase Or VbStrConv.Narrow)
        CheckOperatorNum(ss)    '数の 判定
        CheckOperatorAlpha(ss)
        CheckOperatorChar(ss)
        If ss = "" Then    '処理する文がない
            CheckOperator = False
        Else
            CheckOperator = True '解釈できない文がある
        End If
    End Function
    '数字(半角)を取り除く
    Public Sub CheckOperatorNum(ByRef ss As String)
        ss = TransForm(ss, "0", "", 1)
        ss = TransForm(ss, "1", "", 1)
        ss = TransForm(ss, "2", "", 1)
        ss = TransForm(ss, "3", "", 1)
        ss = TransForm(ss, "4", "", 1)
        ss = TransForm(ss, "5", "", 1)
        ss = TransForm(ss, "6", "", 1)
        ss = TransForm(ss, "7", "", 1)
        ss = TransForm(ss, "8", "", 1)
        ss = TransForm(ss, "9", "", 1)
    End Sub
    '英小文字(半角)を取り除く
    Public Sub CheckOperatorAlpha(ByRef ss As String)
        ss = TransForm(ss, "a", "", 1)
        ss = TransForm(ss, "b", "", 1)
        ss = TransForm(ss, "c", "", 1)
        ss = TransForm(ss, "d", "", 1)
        ss = TransForm(ss, "e", "", 1)
        ss = TransForm(ss, "f", "", 1)
        ss = TransForm(ss, "g", "", 1)
        ss = TransForm(ss, "h", "", 1)
        ss = TransForm(ss, "i", "", 1)
        ss = TransForm(ss, "j", "", 1)
        ss = TransForm(ss, "k", "", 1)
        ss = TransForm(ss, "l", "", 1)
        ss = TransForm(ss, "m", "", 1)
        ss = TransForm(ss, "n", "", 1)   '不能
        ss = TransForm(ss, "o", "", 1)
        ss = TransForm(ss, "p", "", 1)
        ss = TransForm(ss, "q", "", 1)
        ss = TransForm(ss, "r", "", 1)
        ss = TransForm(ss, "s", "", 1)
        ss = TransForm(ss, "t", "", 1)   '不定
        ss = TransForm(ss, "u", "", 1)
        ss = TransForm(ss, "v", "", 1)
        ss = TransForm(ss, "w", "", 1)
        ss = TransForm(ss, "x", "", 1)   '未知数
        ss = TransForm(ss, "y", "", 1)
        ss = TransForm(ss, "z", "", 1)
    End Sub
    '演算子と括弧（半角の文字）を取り除く
    Public Sub CheckOperatorChar(ByRef ss As String)
        ss = TransForm(ss, "+", "", 1)
        ss = TransForm(ss, "-", "", 1)
        ss = TransForm(ss, "*", "", 1)
        ss = TransForm(ss, "/", "", 1)
        ss = TransForm(ss, "(", "", 1)
        ss = TransForm(ss, ")", "", 1)
        ss = TransForm(ss, "[", "", 1)
        ss = TransForm(ss, "]", "", 1)
    End Sub
    '指示文字列を　式番号と　指示の文字列に分ける
    Public Sub BunriCommand(ByVal Command As String, _
            ByRef ShikiNoFront As Integer, ByRef Comm As String)
        ' If there is no ] after the first character, ShikiNoFront is 0 and Comm is the whole
        ' command.
        Dim i As Integer
        i = InStr(2, Command, "]")
        If i = 0 Then
            ShikiNoFront = 0
        Else
            If Left(Command, 1) = "[" Then
                ShikiNoFront = Val(Mid(Command, 2, i - 2))
            Else
                ShikiNoFront = 0
            End If
        End If
        Comm = Right(Command, Len(Command) - i)
        If Len(Comm) > 0 Then
            Comm = StrConv(Left(Comm, 1), VbStrConv.Uppercase) & _
                    Right(Comm, Len(Comm) - 1)
        End If
    End Sub

    '式どうしを足す・引く
    Public Sub ShikinoKaGen(ByRef i As Integer, ByVal ShikiNoFront As Integer, _
                ByVal Comm As String)
        ' Adds slot Komojisu to slot ShikiNoFront, or subtracts it, side by side. Each side
        ' becomes (A)+(B) or (A)-(B) in both display and internal form, under ShikiNoFront's
        ' relation. This is stored in slot i and printed as a stacked column with an underline; i
        ' is then advanced, and the computed sides are stored and printed there. Example: with x＞1
        ' in slot 1 and y＞2 in slot 2, 1+[2] stores (x)+(y)＞(1)+(2), then x+y＞3.
        Dim S As Integer, StrNum As Integer, cikan As Integer, cikaGen As Integer
        Dim Komojisu As Integer
        Dim Hari As String
        Dim KbL As String, LRb As String    '仮左辺、仮右辺
        Dim KhL As String, KhR As String
        Dim LeftExp As String, RightExp As String
        Dim GtMotoExp As String, Lek As String, REk As String
        Dim RelationHuhugou As String

        StrNum = InStr(Comm, "[")
        Komojisu = Val(Mid(Comm, StrNum + 1, InStr(Comm, "]") - StrNum - 1))
        RelationHuhugou = MemRelation(ShikiNoFront)
        KbL = MemLeftExp(ShikiNoFront, 2)   '同じ計算をするために　[2] を通す必要あり。
        GtMotoExp = MemLeftExp(Komojisu, 2)
        KhL = "(" & KbL & ")" & Left(Comm, 1) & "(" & GtMotoExp & ")"
        KbL = MemLeftExp(ShikiNoFront, 1)   '　左辺式　１
        Lek = MemLeftExp(Komojisu, 1)
        LeftExp = "(" & KbL & ")" & Left(Comm, 1) & "(" & Lek & ")"
        LRb = MemRightExp(ShikiNoFront, 2)  '右辺式　２
        GtMotoExp = MemRightExp(Komojisu, 2)
        KhR = "(" & LRb & ")" & Left(Comm, 1) & "(" & GtMotoExp & ")"
        LRb = MemRightExp(ShikiNoFront, 1)  '　右辺式　１
        REk = MemRightExp(Komojisu, 1)
        RightExp = "(" & LRb & ")" & Left(Comm, 1) & "(" & REk & ")"

        HozonExp(i, LeftExp, RightExp, RelationHuhugou, KhL, KhR)
        cikan = 0
        ShikinoKagenHyoji("　", KbL, LRb, RelationHuhugou, cikan)
        cikaGen = cikan
        ShikinoKagenHyoji(StrConv(Left(Comm, 1), VbStrConv.Lowercase Or VbStrConv.Wide), Lek, REk, RelationHuhugou, cikan)
        ' The underline spans the longer of the two printed lines, measured in full-width units by
        ' ZENBytes, with one ― per unit.
        If cikan < cikaGen Then cikan = cikaGen
        Hari = ""
        For S = 1 To cikan  '下線を引く
            Hari = Hari & "―"
        Next
        Console.Write(vbCrLf & Hari)
        Console.WriteLine("   ・・・ [" & i & "]")
        i = i + 1
        KhL = CalkExpression(KhL)   'イコールでつないでから計算する
        KhR = CalkExpression(KhR)
        ShikiHyoji(i, KhL, RelationHuhugou, KhR)
        Console.WriteLine()
        HozonExp(i, KhL, KhR, RelationHuhugou, KhL, KhR)
    End Sub

    '足す・引く式を表示し、表示した文字数を L に返す
    Public Function ShikinoKagenHyoji(ByVal Enzan As String, ByVal LeftExp As String, _
            ByVal RightExp As String, ByVal Relation As String, ByRef L As Integer) As Integer
        ' Prints one operand of a stacked addition. With L = 0 (the first operand), the lines
        ' start with full-width spaces and end with a newline. Otherwise the operator and ） prefix
        ' the main line, or the denominator row when fractions are shown, and that last line is
        ' written without a newline so the underline follows it. The width of the main line goes
        ' back through L.
        Dim LeftS As String = "", LeftB As String = "", LeftK As String = ""
        Dim RightS As String = "", RightB As String = "", RightK As String = ""
        Dim hs As Boolean, hk As Boolean
        hs = JointHenS(LeftExp, LeftS, LeftB, LeftK)
        hk = JointHenS(RightExp, RightS, RightB, RightK)
        Console.ForegroundColor = ConsoleColor.White
        If hs Or hk Then
            LeftS = "　　" & LeftS & "   " & RightS
            Console.WriteLine(LeftS)
            LeftB = "　　" & LeftB & " " & Relation & " " & RightB
            Console.WriteLine(LeftB)
            If L = 0 Then
                LeftK = "　　" & LeftK & "   " & RightK
                Console.WriteLine(LeftK)
            Else
                LeftK = Enzan & "）" & LeftK & "   " & RightK
                Console.Write(LeftK)
            End If
        ElseIf L = 0 Then
            LeftB = Enzan & "　" & LeftB & " " & Relation & " " & RightB
            Console.WriteLine(LeftB)
        Else
            LeftB = Enzan & "）" & LeftB & " " & Relation & " " & RightB
            Console.Write(LeftB)
        End If
        L = ZENBytes(LeftB)
    End Function

    ''' <summary>
    ''' Whichever side of the given equation is a single letter is taken as the variable, and the
    ''' other side as its value. Every occurrence in both target sides is replaced by the value in
    ''' brackets; for example, x and 2y turn 3x+1 into 3(2y)+1. Returns False when neither side is a
    ''' single letter.
    ''' </summary>
    Public Function SubDainyu(ByVal DLExp As String, ByVal DRExp As String, _
                    ByRef CLeftExp As String, ByRef CRightExp As String) As Boolean
        Dim DHenSu As String, Dkk As String
        DHenSu = "" : Dkk = ""
        If Len(DLExp) = 1 And Char.IsLetter(DLExp) Then
            DHenSu = DLExp : Dkk = DRExp
        ElseIf Len(DRExp) = 1 And Char.IsLetter(DRExp) Then
            DHenSu = DRExp : Dkk = DLExp
        Else
            SubDainyu = False : Exit Function
        End If
        SubSubDainyu(DHenSu, Dkk, CLeftExp)
        SubSubDainyu(DHenSu, Dkk, CRightExp)
        SubDainyu = True
    End Function
    ''' <summary>
    ''' Scans from the end, so text inserted at ii lies right of the part still to be scanned and is
    ''' never examined again, even if it contains S.
    ''' </summary>
    Public Sub SubSubDainyu(ByVal S As String, ByVal SExp As String, _
                            ByRef Exp As String)
        Dim ii As Integer
        ii = Len(Exp)
        Do While ii
            If Mid(Exp, ii, 1) = S Then
                Exp = Left(Exp, ii - 1) & _
                     "(" & SExp & ")" & _
                      Right(Exp, Len(Exp) - ii)
            End If
            ii = ii - 1
        Loop
    End Sub

    ''' <summary>
    ''' Builds left, relation, right from the display column, and also the mirrored right, reversed
    ''' relation, left; either is accepted if it equals Answer(j) exactly as text. Example: with
    ''' Answer x＜3, a slot holding 3＞x matches through the mirrored form.
    ''' </summary>
    Public Function CompareAnswer(ByVal i As Integer, ByVal j As Integer) As Boolean
        Dim Expression0 As String, Expression1 As String, Expression2 As String
        Dim hugoM As String
        Expression0 = MemRelation(i)
        hugoM = ""
        Select Case Expression0
            Case "≦" : hugoM = "≧"
            Case "≧" : hugoM = "≦"
            Case "＜" : hugoM = "＞"
            Case "＞" : hugoM = "＜"
        End Select
        Expression1 = MemLeftExp(i, 1) & MemRelation(i) & MemRightExp(i, 1)
        Expression2 = MemRightExp(i, 1) & hugoM & MemLeftExp(i, 1)
        If (Expression1 = Answer(j)) Or (Expression2 = Answer(j)) Then
            CompareAnswer = True
        Else
            CompareAnswer = False
        End If
    End Function

    ''' <summary>
    ''' Shows a solution pair written as expr＝(a,b). The text up to and including ＝ is one piece,
    ''' and each value is split at ／ into numerator and denominator. p and Kt end up as the slash
    ''' positions in the two values, so three rows are printed only when one of the values is a
    ''' fraction.
    ''' </summary>
    Public Sub KaiHyoji(ByVal Exp As String)
        '====解表示===
        Dim Exp2 As String
        Dim p As Integer, Kt As Integer
        Dim LeftS As String = "", LeftB As String = "", HenkanS As String = ""
        Exp = StrConv(Exp, VbStrConv.Lowercase Or VbStrConv.Wide)
        p = InStr(Exp, "＝")   '単一の式と解の値を分ける
        PartsBunsu(Left(Exp, p), LeftS, LeftB, HenkanS)
        Exp = Right(Exp, Len(Exp) - p) '等号を除いたもの Expに
        Kt = InStr(Exp, "，")
        Exp2 = Mid(Exp, 2, Kt - 2)
        Exp = Mid(Exp, Kt + 1, Len(Exp) - Kt - 1)
        PartsBunsu("（" & "　", LeftS, LeftB, HenkanS)
        '=======
        p = InStr(Exp2, "／")
        If p > 0 Then
            PartsBunsu(Left(Exp2, p - 1), Right(Exp2, _
                Len(Exp2) - p), LeftS, LeftB, HenkanS)
        Else
            PartsBunsu(Exp2, LeftS, LeftB, HenkanS)
        End If
        PartsBunsu("　，", LeftS, LeftB, HenkanS)
        '=======
        Kt = InStr(Exp, "／")
        If Kt > 0 Then
            PartsBunsu(Left(Exp, Kt - 1), _
                Right(Exp, Len(Exp) - Kt), LeftS, LeftB, HenkanS)
        Else
            PartsBunsu(Exp, LeftS, LeftB, HenkanS)
        End If
        '====解=======
        PartsBunsu("　）", LeftS, LeftB, HenkanS)
        If p + Kt > 0 Then
            Console.WriteLine(LeftS)
            Console.WriteLine(LeftB)
            Console.WriteLine(HenkanS)
        Else
            Console.WriteLine(vbCrLf & LeftB)
        End If
    End Sub

    ''' <summary>
    ''' Prints the prompt that the S, T and N branches of CommandWork answer with a ReadLine after a
    ''' correct claim.
    ''' </summary>
    Public Sub SeikaiHyoji(ByVal PN As Integer)
        Console.ForegroundColor = ConsoleColor.Green
        Console.WriteLine(vbCrLf & _
        "  次の出題は、[Enter]キー " & "// " & _
        "終了は " & Chr(34) & " bye_now " & Chr(34) & " を入力してください。" & vbCrLf)
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.Write("      [Enter]   or   bye_now  ? ")
    End Sub

    ''' <summary>
    ''' The parameter shadows the constant. MainCalk passes the constant, so rows 1 to 31 of the
    ''' expression columns and of MemCommand are blanked; MemRelation is not touched.
    ''' </summary>
    Public Sub InitMemory(ByVal Tekazu)

        Dim ii As Integer
        For ii = 1 To Tekazu + 1
            MemLeftExp(ii, 1) = ""
            MemRightExp(ii, 1) = ""
            MemLeftExp(ii, 2) = ""
            MemRightExp(ii, 2) = ""
            MemCommand(ii) = ""
        Next
    End Sub

    '丸括弧の対応の検査 Ch :文字列
    Public Function JigenKensaMaru(ByVal Ch As String) As Boolean
        ' Counts ( as +1 and ) as -1 over the whole string and compares only the total, so (x+1
        ' fails while )( passes.
        Dim i As Integer, S As String, ii As Integer
        i = Len(Ch)
        ii = 0
        Do While i
            S = Mid(Ch, i, 1)    '文末から検査
            If S = "(" Then ii = ii + 1
            If S = ")" Then ii = ii - 1
            i = i - 1
        Loop

        If ii = 0 Then
            JigenKensaMaru = True
        Else
            JigenKensaMaru = False
        End If
    End Function

    '角括弧の対応の検査 Ch :文字列
    Public Function JigenKensaKaku(ByVal Ch As String) As Boolean
        ' Applies the same total-count rule as JigenKensaMaru, to [ and ].
        Dim i As Integer, S As String, ii As Integer
        i = Len(Ch)
        ii = 0
        Do While i
            S = Mid(Ch, i, 1)    '文末から検査
            If S = "[" Then ii = ii + 1
            If S = "]" Then ii = ii - 1
            i = i - 1
        Loop

        If ii = 0 Then
            JigenKensaKaku = True
        Else
            JigenKensaKaku = False
        End If
    End Function
    ''' <summary>
    ''' Handles commands that act on the session rather than on an expression. Returns True when the
    ''' command is used up here: exit answered with anything but yes, list, help, and the two
    ''' input-mode switches. Otherwise returns False, including for 不定 and 不能, which come back
    ''' rewritten so that MainCalk carries them out.
    ''' </summary>
    Public Function SpecialOrder(ByRef Command As String, _
    ByRef MaxShikiNo As Integer) As Boolean
        Dim ToDisp = True, i As Integer
        Select Case Command
            Case "exit"
                Console.ForegroundColor = ConsoleColor.Yellow
                Console.Write("ここで終わりにしますか( Yes or No )？")
                Console.ForegroundColor = ConsoleColor.White
                Command = StrConv(Console.ReadLine, VbStrConv.Lowercase Or VbStrConv.Narrow)
                If Command = "yes" Then
                    Console.WriteLine(" ・・・　See You Again !!" & vbCrLf)
                    End
                Else
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine(vbCrLf & "続けます！")
                End If
            Case "list"   '表示
                If MaxShikiNo > 0 Then
                    Console.ForegroundColor = ConsoleColor.White
                    ' Lists slots 1 to MaxShikiNo - 1, each followed at column ProbKazu by the
                    ' command that produced it.
                    For i = 1 To MaxShikiNo - 1
                        Console.Write("[ " & i & " ]  " & MemLeftExp(i, 1) & MemRelation(i) & MemRightExp(i, 1))
                        Console.SetCursorPosition((ProbKazu), Console.CursorTop)
                        Console.WriteLine(": " & MemCommand(i))
                    Next
                End If
            Case "help"
                Using proc As New System.Diagnostics.Process
                    proc.StartInfo.FileName = HelpHtmlFile
                    proc.Start()
                End Using
            Case "不定", "ふてい", "t", "不定で", "不定です"
                ' Slot 1 always holds the problem, so the claim is attached to it.
                Command = "[1]T"
                ToDisp = False
            Case "不能", "ふのう", "n", "不能で", "不能です"
                Command = "[1]N"
                ToDisp = False

            Case "助さん", "すけさん", "sukesan"
                ' These two cases set SukeShiyoSW to 1 (dialog input) or 0 (typed console input).
                SukeShiyoSW = 1
            Case "隠さん", "かくさん", "kakusan"
                SukeShiyoSW = 0
            Case Else
                ToDisp = False
        End Select
        SpecialOrder = ToDisp
    End Function

    ''' <summary>
    ''' Validates a parsed command before CommandWork runs. The checks are tried in order, and the
    ''' first failure prints its message and returns False; for example, [5]+3 when MaxShikiNo is 5
    ''' gives [5]式は、ありません. A rejected command's MemCommand entry is blanked so list does not show
    ''' it.
    ''' </summary>
    Public Function InnerCommandTest(ByVal Command As String, _
                ByVal ShikiNoFront As Integer, ByVal Comm As String, _
                ByVal i As Integer) As Boolean
        Dim PlusPoint As Integer
        Dim MinusPoint As Integer
        Dim Jyouken As Integer
        InnerCommandTest = True
        ' Commands ending in T or N skip every check.
        If Right(Command, 1) = "T" Then
        ElseIf Right(Command, 1) = "N" Then
        ElseIf InStr(Command, "[") = 0 Or _
            InStr(Command, "[") > InStr(Command, "]") Then
            ' Reached when there is no [ at all, or when the first [ comes after the first ].
            Console.ForegroundColor = ConsoleColor.Magenta
            Console.WriteLine(" 式の指定がありません。")
            InnerCommandTest = False
        ElseIf InStr(Command, "]") = Len(Command) Then
            ' Text ending at ], such as [2], names an expression but gives no instruction. The
            ' message depends on whether that slot exists.
            Console.ForegroundColor = ConsoleColor.Magenta
            If ShikiNoFront < 1 Or _
                ShikiNoFront >= i Then
                Console.WriteLine(" [ " & ShikiNoFront & " ]式はありません。")
            Else
                Console.WriteLine(" [ " & ShikiNoFront & " ]式への指示がありません。")
            End If
            InnerCommandTest = False
        ElseIf (InStr(Comm, "(") > 0 Or InStr(Comm, ")") > 0) _
            And Not JigenKensaMaru(Comm) Then
            Console.ForegroundColor = ConsoleColor.Magenta
            Console.WriteLine(" 指示の括弧()に過不足があります。")
            InnerCommandTest = False
        ElseIf (InStr(Comm, "[") > 0 Or InStr(Comm, "]") > 0) _
            And Not JigenKensaKaku(Comm) Then
            Console.ForegroundColor = ConsoleColor.Magenta
            Console.WriteLine(" 指示の括弧[ ]に過不足があります。")
            InnerCommandTest = False
        Else
            Select Case ShikiNoFront
                Case Is >= i
                    Console.ForegroundColor = ConsoleColor.Magenta
                    Console.WriteLine(" [ " & ShikiNoFront & " ]式は、ありません。")
                    InnerCommandTest = False
                Case Is < 1
                    Console.ForegroundColor = ConsoleColor.Magenta
                    Console.WriteLine(" 式番号に異常があります。")
                    InnerCommandTest = False
                Case Else
                    Select Case Left(Comm, 1)
                        Case "+", "-", "*", "/", "M", "I"
                            If CheckOperator(Right(Comm, Len(Comm) - 1)) _
                            And Not Left(Comm, 1) = "I" Then
                                Console.ForegroundColor = ConsoleColor.Magenta
                                Console.WriteLine(" 指示に、解釈できない文(文字)が含まれています。")
                                InnerCommandTest = False : Exit Select
                            ElseIf Left(Comm, 1) = "I" Then
                                If Mid(Comm, 2, 1) <> "[" _
                                Or Right(Comm, 1) <> "]" Then
                                    Console.ForegroundColor = ConsoleColor.Magenta
                                    Console.WriteLine(" 指示に、代入する式名がないか、式の指定に間違いがあります。")
                                    InnerCommandTest = False : Exit Select
                                ElseIf Len(Comm) < 4 Then
                                    Console.ForegroundColor = ConsoleColor.Magenta
                                    Console.WriteLine(" 代入する式の指定がありません。")
                                    InnerCommandTest = False : Exit Select
                                Else
                                    ' The number between "I[" and "]"; what is not a number reads as 0
                                    ' and is refused below.
                                    Jyouken = Val(Mid(Comm, 3, Len(Comm) - 3))
                                    If Jyouken < 1 Or Jyouken >= MaxShikiNo Then
                                        Console.ForegroundColor = ConsoleColor.Magenta
                                        Console.WriteLine(" 該当する [" & Jyouken & "]式 がありません。")
                                        InnerCommandTest = False : Exit Select
                                    ElseIf ShikiNoFront = Jyouken Then
                                        Console.ForegroundColor = ConsoleColor.Magenta
                                        Console.WriteLine(" 代入する式[" & Jyouken & "] " & _
                                        "と" & " 代入される式 が同じです。")
                                        InnerCommandTest = False : Exit Select
                                    End If
                                End If
                            End If

                            ' Any /0, such as +3/0 or /0, is refused before it can reach a
                            ' division.
                            If InStr(Comm, "/0") <> 0 Then
                                Console.ForegroundColor = ConsoleColor.Yellow
                                Console.WriteLine(" 分母が 0 は計算できません。")
                                InnerCommandTest = False : Exit Select
                            End If

                            ' A minus directly after a slash, from the third character on, is
                            ' refused, as in *2/-3; the sign must go on the numerator.
                            If (Left(Comm, 1) = "*" Or Left(Comm, 1) = "+" Or Left(Comm, 1) = "-") _
                            And InStr(3, Comm, "/-") > 0 Then
                                Console.ForegroundColor = ConsoleColor.Yellow
                                Console.WriteLine(" 分母に負の数は使えません。分子に付けてください。")
                                InnerCommandTest = False : Exit Select
                            End If
                            If Left(Comm, 1) = "*" And InStr(1, Comm, "*/") > 0 Then
                                Console.ForegroundColor = ConsoleColor.Magenta
                                Console.WriteLine(" 掛け算する数が、見つかりません。")
                                InnerCommandTest = False : Exit Select
                            End If
                            ' A + or - from the third character on means a sum, as in *x+1 or
                            ' *(x+1), and is refused. A sign in second place, as in *-2, is
                            ' allowed.
                            If Left(Comm, 1) = "*" Or Left(Comm, 1) = "/" Then
                                PlusPoint = InStr(3, Comm, "+")
                                MinusPoint = InStr(3, Comm, "-")
                                If PlusPoint > 0 Or MinusPoint > 0 Then
                                    Console.ForegroundColor = ConsoleColor.Magenta
                                    If InStr(2, Comm, "(") > 0 Then
                                        Console.WriteLine(" カッコを取って 依頼してみてください。")
                                    Else
                                        Console.WriteLine(" この式の掛け算・割り算はできません。")
                                    End If
                                    InnerCommandTest = False : Exit Select
                                End If
                            End If
                            ' A bare operator with nothing after it.
                            If Len(Comm) = 1 And Not Comm = "I" Then
                                Console.ForegroundColor = ConsoleColor.Magenta
                                Console.WriteLine(" どのような式(数)を使うのか が分かりません。")
                                InnerCommandTest = False : Exit Select
                            End If
                        Case "C"
                            ' Anything after C other than a bracketed part that ends the string is
                            ' refused, so C passes and Cx is refused.
                            If InStr(Comm, ")") + 1 < Len(Comm) Then
                                Console.ForegroundColor = ConsoleColor.Magenta
                                Console.WriteLine(" 計算以降の指示がわかりません。")
                                InnerCommandTest = False
                            End If
                    End Select
            End Select
        End If
        If Not InnerCommandTest Then MemCommand(i) = ""
    End Function

    ''' <summary>
    ''' Computes one side. Trans_InnerForm brings it into the internal +num letters/den term form,
    ''' Calk_Expression distributes and collects like terms, and Trans_OuterForm writes it back for
    ''' display. Callers wrap the side in brackets, so the whole side becomes one group with
    ''' coefficient 1/1. Example: (x+2) becomes +1/1(+1x/1+2/1), then +1x/1+2/1, then x+2.
    ''' </summary>
    Public Function CalkExpression(ByVal ss As String) As String

        If ss = "(0)" Then
            ss = "0"
        Else
            ss = Trans_InnerForm(ss)
            ss = Calk_Expression(ss)
            ss = Trans_OuterForm(ss)
        End If
        CalkExpression = ss
    End Function
    '標準形(内部式)への変換
    Public Function Trans_InnerForm(ByVal ss As String) As String
        ' Each step depends on the ones before it. Signs are unified so every term starts with +,
        ' each bracket gets a coefficient, every ( is followed by +, a bare letter gets
        ' coefficient 1, and every term gets a denominator. Example: (x+2) becomes +1(+1x+2) and
        ' then +1/1(+1x/1+2/1).
        ss = StrConv(ss, VbStrConv.Lowercase Or VbStrConv.Narrow)
        If ss = "" Then Return ss
        ss = TransForm(ss, " ", "", 1)    '空白を取り除く
        ss = KakkoKakko(ss)
        ss = TransFormDouble(ss, "++", "+", 1)
        '最初が “＋”で始まっていないとき、補って加える
        If Left(ss, 1) <> "+" Then
            ' A missing leading sign is supplied so every term, the first one included, starts
            ' with a sign.
            ss = "+" & ss
        End If
        ' Subtraction becomes addition of a negative, written +-. The search starts at the third
        ' character so a leading +- is left alone; starting at 1 would turn +-2x into ++-2x.
        ss = TransForm(ss, "+-", "-", 3)
        ss = TransForm(ss, "-", "+-", 3)
        ' Brackets get an explicit coefficient: +( becomes +1(, -( becomes -1(, and +1 is inserted
        ' into ((. This way Calk_Bunpai always finds a number before each (.
        ss = TransForm(ss, "+(", "+1(", 1)
        ss = TransForm(ss, "-(", "-1(", 2)
        ss = TransForm(ss, "((", "(+1(", 1)
        ss = TransFormNum(ss)   '数の調整
        ss = TransFormStr(ss)   '項の調整
        ss = TransDenomi(ss)   '分母分子の調整 ( 一段目のみ)
        ss = TransDoubleDenomi(ss) '二重分母を変換 ( 一段目のみ)
        Trans_InnerForm = ss
    End Function
    ''' <summary>
    ''' Unlike TransForm, the search resumes on the last inserted character, so a run collapses
    ''' completely: +++ becomes + here, but ++ with TransForm.
    ''' </summary>
    Public Function TransFormDouble(ByVal ss As String, ByVal Moto As String, _
            ByVal Kae As String, ByVal si As Integer) As String
        Dim x As Integer, Motolen As Integer, Kaelen As Integer
        Motolen = Len(Moto) : Kaelen = Len(Kae)
        Do
            x = InStr(si, ss, Moto)
            If x = 0 Then Exit Do
            ss = Left(ss, x - 1) & Kae & Right(ss, Len(ss) - Motolen - x + 1)
            si = x + Kaelen - 1
        Loop While Len(ss) >= si
        Return ss
    End Function
    ' "(" の後に "+" を補う

    Public Function TransFormNum(ByVal ss As String) As String
        ' Example: +1(x+-2) becomes +1(+x+-2). A ( already followed by + is left alone.
        Dim i As Integer
        i = 1
        Do
            i = InStr(i, ss, "(")
            If i = 0 Then Exit Do
            If Mid(ss, i + 1, 1) <> "+" Then
                ss = Left(ss, i) & "+" & Right(ss, Len(ss) - i)
            End If
            i = i + 1
        Loop
        Return ss

    End Function
    '文字式の調整  "+x" を "+1x" に補完する
    Public Function TransFormStr(ByVal ss As String) As String
        Dim i As Integer, Kt As String
        i = InStr(1, ss, "+")
        Do Until i = 0
            Kt = Mid(ss, i + 1, 1)  '次の文字
            If Char.IsLetter(Kt) Then ss = Left(ss, i) & "1" & Right(ss, Len(ss) - i)
            ' Covers a negative letter term: +-x becomes +-1x, so every letter term carries a
            ' number.
            If Kt = "-" And Char.IsLetter(Mid(ss, i + 2, 1)) Then _
                ss = Left(ss, i + 1) & "1" & Right(ss, Len(ss) - i - 1)
            i = InStr(i + 1, ss, "+")
        Loop
        Return ss
    End Function
    '各項の分母分子の調整
    Public Function TransDenomi(ByVal ss As String) As String
        ' Walks the terms from the right end back to the left, each term starting at its +, and
        ' lets InForm_Ko give each term a denominator. Example: +1(+1x+2) becomes +1/1(+1x/1+2/1).
        Dim i As Integer, S As String, Ise As Integer, Ko As String
        S = ""
        Ise = Len(ss)
        Do
            i = Ise - 1
            Do
                S = Mid(ss, i, 1) '次の文字
                If S = "+" Then Exit Do
                If S = ")" And Mid(ss, i + 1, 1) = "/" Then Ise = i
                i = i - 1
            Loop While i > 1
            Ko = Mid(ss, i, Ise - i + 1)
            If Ko = "" Then Exit Do
            ss = Left(ss, i - 1) & InForm_Ko(Ko) & Right(ss, Len(ss) - Ise)
            Ise = i - 1
        Loop While Ise >= 1
        Return ss
    End Function
    '項(内部式　各項)の分母分子の調整 str: 項
    Public Function InForm_Ko(ByVal Ko As String) As String
        ' A term without / gets /1 at the end, or in front of its first ), or failing that in
        ' front of its first (. When the character after a / does not read as a nonzero digit, a 1
        ' is inserted after the slash, so +3/x becomes +3/1x.
        Dim s1 As Integer
        InForm_Ko = Ko
        s1 = InStr(1, Ko, "/")
        If s1 > 0 Then
            If Val(Mid(Ko, s1 + 1, 1)) = 0 Then
                Ko = Left(Ko, s1) & "1" & Right(Ko, Len(Ko) - s1)
            End If
        Else
            s1 = InStr(1, Ko, ")")
            If s1 = 0 Then s1 = InStr(1, Ko, "(")
            If s1 = 0 Then
                Ko = Ko & "/" & "1"
            Else
                Ko = Left(Ko, s1 - 1) & "/" & "1" & Right(Ko, Len(Ko) - s1 + 1)
            End If
        End If
        Return Ko
    End Function
    '   二重分数の調整
    Public Function TransDoubleDenomi(ByVal ss As String) As String
        ' The outer /c of a term shaped +a/b(…)/c is folded into the coefficient's denominator,
        ' and the search repeats until the text stops changing. Example: inside a wrapped side,
        ' +3/2(+1x/1)/5 becomes +3/10(+1x/1).
        Dim MaeK1 As Integer, AtoK2 As Integer, i As Integer
        Dim KariBunbo As String, SumiMae As String, kazu As Integer
        Dim A2 As Integer, A3 As Integer
        Dim SumiAto As String, k3 As Integer, k4 As Integer
        Do
            SumiMae = ss
            MaeK1 = InStr(ss, ")/")        '  「)/」がある(一段目の二重分母 )
            If MaeK1 > 0 Then
                AtoK2 = InStr(MaeK1 + 2, ss, ")")
                A2 = InStr(MaeK1 + 2, ss, "+")
                If AtoK2 = 0 Or A2 = 0 Then
                    A3 = AtoK2 + A2
                Else
                    A3 = Math.Min(AtoK2, A2)
                End If
                KariBunbo = Mid(ss, MaeK1 + 2, A3 - MaeK1 - 2)
                k3 = MaeK1 - 1 : kazu = -1
                Do  '　 "(" と ")" のカウント
                    Select Case Mid(ss, k3, 1)
                        Case ")" : kazu = kazu - 1
                        Case "(" : kazu = kazu + 1
                    End Select
                    k3 = k3 - 1
                Loop Until kazu = 0
                k4 = k3
                Do Until Mid(ss, k4, 1) = "+"
                    k4 = k4 - 1
                    If k4 = 0 Then Exit Do
                Loop
                SumiAto = Mid(ss, k4, k3 - k4 + 1)
                i = InStr(SumiAto, "/")
                If i > 0 Then
                    Dim Komono As String
                    Dim KaisuNo As Integer, KaisuBN As Integer
                    Komono = Left(SumiAto, i)
                    KaisuNo = Val(Right(SumiAto, Len(SumiAto) - i))
                    KaisuBN = Val(KariBunbo)
                    ss = Left(ss, k4 - 1) & _
                        Komono & _
                        Str(KaisuNo * KaisuBN) & _
                        Mid(ss, k3 + 1, MaeK1 - k3) & _
                        Right(ss, Len(ss) - A3 + 1)
                    ss = TransForm(ss, " ", "", 1)
                End If
            End If
        Loop While ss <> SumiMae
        Return ss
    End Function
    '空の括弧 "()" の処置
    Public Function KakkoKakko(ByVal ss As String) As String
        ' If nothing but letters, operators, brackets and zeros remains, the whole side is taken
        ' as zero and 0 is returned, as for (0x). An empty () right after ) becomes /1, and any
        ' other () becomes 0.
        Dim i As Integer, Checkss As String
        Checkss = ss : CheckOperatorAlpha(Checkss)
        CheckOperatorChar(Checkss)
        Checkss = TransForm(Checkss, "0", "", 1)
        If Checkss = "" Then Return "0"
        i = InStr(ss, "()")     'ss 全ての "()" を置換
        Do Until i = 0
            If (Mid(ss, i - 1, 1)) = ")" Then
                ss = Left(ss, i - 1) & "/1" & Right(ss, Len(ss) - i - 1)
            Else
                ss = Left(ss, i - 1) & "0" & Right(ss, Len(ss) - i - 1)
            End If
            i = InStr(ss, "()")
        Loop
        Return ss
    End Function

    '内部式の計算
    Public Function Calk_Expression(ByVal ss As String) As String
        ' Distribution must come first, because Calk_DouruiKou expects a flat list of terms
        ' without brackets.
        ss = Calk_Bunpai(ss)
        ss = Calk_DouruiKou(ss)
        Calk_Expression = ss
    End Function
    ''' <summary>
    ''' Takes the first ), walks back to the nearest ( and then to the + that starts its
    ''' coefficient, and replaces +coef(…) with the distributed terms. The first ) always closes an
    ''' innermost group, so nested groups are resolved from the inside out. The search restarts
    ''' where the replaced text begins.
    ''' </summary>
    Public Function Calk_Bunpai(ByVal ss As String) As String
        Dim i As Integer, MaeK1 As Integer, AtoK2 As Integer
        i = 1
        Do
            AtoK2 = InStr(i, ss, ")")
            If AtoK2 = 0 Then Exit Do
            MaeK1 = AtoK2
            Do
                MaeK1 = MaeK1 - 1
                If Mid(ss, MaeK1, 1) = "(" Then
                    Do Until Mid(ss, MaeK1, 1) = "+"
                        MaeK1 = MaeK1 - 1
                    Loop
                    Exit Do
                End If
            Loop
            ss = Left(ss, MaeK1 - 1) & Bunpai(Mid(ss, MaeK1, (AtoK2 - MaeK1 + 1))) & _
            Right(ss, Len(ss) - AtoK2)
            i = MaeK1
        Loop
        Calk_Bunpai = ss
    End Function
    'ss::  +a(+b/c+d/e) といった表記になっている
    Public Function Bunpai(ByVal ss As String) As String
        ' Multiplies the leading coefficient into each term inside the brackets and reduces each
        ' product. Examples: +3/1(+1x/1+2/1) gives +3x/1+6/1, and +1/2(+2x/1+3/1) gives +1x/1+3/2.
        ' The closing ) is turned into + so the last term is delimited like the others.
        Dim MN As String = "", MC As String = "", MBN As String = "", MBC As String = ""
        Dim SN As String = "", SC As String = "", SBN As String = "", SBC As String = ""
        Dim i As Integer, sspace As Integer
        Dim SumiFr As String
        If Right(ss, 1) = ")" Then
            ss = Left(ss, Len(ss) - 1) & "+"
        End If
        SumiFr = ""
        sspace = InStr(1, ss, "(")
        Bunkatsu(Left(ss, sspace - 1), MN, MC, MBN, MBC)
        MN = Right(MN, Len(MN) - 1)
        ' Skips the ( and the + that TransFormNum placed after it.
        sspace = sspace + 2
        Do
            i = InStr(sspace, ss, "+")
            If i = 0 Then Exit Do
            Bunkatsu(Mid(ss, sspace, i - sspace), SN, SC, SBN, SBC)
            KeisuWarizan(MN, MBN, SN, SBN, SN, SBN)
            HensuWarizan(MC, MBC, SC, SBC, SC, SBC)
            ' Str puts a space before positive numbers. These spaces are removed when the result
            ' is returned.
            SumiFr = SumiFr & "+" & SN & SC & "/" & SBN & SBC
            sspace = i + 1
        Loop
        Bunpai = TransForm(SumiFr, " ", "", 1)
    End Function
    '係数の掛け算と約分
    Public Sub KeisuWarizan(ByVal MN As String, ByVal MBN As String, _
                        ByVal SN As String, ByVal SBN As String, _
                        ByRef s As String, ByRef B As String)
        ' Multiplies numerators and denominators and reduces both by their greatest common
        ' divisor. A negative denominator sends its sign to the numerator, so 3 over -6 becomes -1
        ' over 2. A product outside the Integer range ends the program after a message box.
        Dim b1 As Integer, a As Integer
        Dim bC As Long
        Try
            a = Val(MN) * Val(SN)
            b1 = Val(MBN) * Val(SBN)
        Catch
            MsgBox("数が大きすぎます。" & vbCrLf & "終了します。", , "エラー報告")
            End
        End Try

        bC = GCM(Math.Abs(a), Math.Abs(b1))    '最大公約数
        If b1 < 0 Then    '分母が負であれば、分子にマイナスを移動
            a = -1 * a / bC
        Else
            a = a / bC        '分子を約分
        End If
        b1 = Math.Abs(b1 / bC)   '分母
        s = Str(a) : B = Str(b1)
    End Sub
    ' 最大公約数

    Public Function GCM(ByVal d As Long, ByVal e As Long) As Long
        ' Uses the subtraction form of Euclid's method: the larger value is replaced by the
        ' difference until both are equal. Example: 12 and 8 go to 8 and 4, then 4 and 4, giving
        ' 4. A zero input returns 1, so 0 over 5 is left as it is.
        Dim f As Long
        Dim a As Long, b As Long
        a = Math.Abs(d) : b = Math.Abs(e)
        If a = 0 Or b = 0 Then Return 1
        Do
            f = a : a = b
            If f < a Then
                b = f : f = a : a = b
            End If
            b = f - a
        Loop While f <> a
        Return f
    End Function
    ' 文字の約分
    Public Sub HensuWarizan(ByVal MC As String, ByVal MBC As String, _
        ByVal SC As String, ByVal SBC As String, _
         ByRef s As String, ByRef B As String)
        ' Concatenates the letters and cancels each denominator letter against one equal numerator
        ' letter. Example: numerator letters x and y over denominator x leave y over an empty
        ' denominator.
        Dim k As Integer, i As Integer
        s = MC + SC : B = MBC + SBC
        For k = Len(B) To 1 Step -1
            i = Len(s)
            Do While i >= 1
                If Mid(s, i, 1) = Mid(B, k, 1) Then
                    s = Left(s, i - 1) & Right(s, Len(s) - i)
                    i = Len(s) : B = Left(B, k - 1) & Right(B, Len(B) - k)
                    k = Len(B)
                    If Not (i = 0 Or k = 0) Then Continue Do
                    Exit Do
                End If
                i = i - 1
            Loop
        Next
    End Sub
    '項を分割する str: 項  SN:係数 SC:文字 BN:分母係数 BC:分母文字
    Public Sub Bunkatsu(ByVal ss As String, ByRef SN As String, _
        ByRef SC As String, ByRef BN As String, ByRef BC As String)
        ' The last / separates numerator from denominator, and a term without / gets denominator
        ' +1. Example: 3xy/2z gives 3, xy, 2 and z.
        Dim i As Integer, sslen As Integer
        sslen = Len(ss)
        i = sslen
        Do
            i = i - 1
            If Mid(ss, i, 1) = "/" Then
                KeisuHensu(Right(ss, sslen - i), BN, BC)
                Exit Do
            End If
        Loop While i <> 1
        If i = 1 Then
            BN = "+1" : BC = ""
        Else
            ss = Left(ss, i - 1)
        End If
        KeisuHensu(ss, SN, SC) '係数と文字に分割
    End Sub
    '項の　係数と文字を分ける str: 項
    Public Sub KeisuHensu(ByVal ss As String, _
        ByRef n As String, ByRef C As String)
        ' Everything up to the last digit is the coefficient, and the rest is the letters, sorted.
        ' Example: -2yx gives -2 and xy.
        Dim sive As Integer
        Dim Sl As Integer
        Sl = Len(ss)
        sive = Sl
        Do Until sive = 0
            If IsNumeric(Mid(ss, sive, 1)) Then Exit Do
            sive = sive - 1
        Loop
        n = Left(ss, sive)
        C = MojiNarabiKae(Right(ss, Sl - sive))
    End Sub
    '文字の並び変え
    Public Function MojiNarabiKae(ByVal ss As String) As String
        ' Bubble sort by character code, so yx and xy end up as the same string and Calk_DouruiKou
        ' treats them as like terms.
        Dim Sl As String, Sb As String, i As Integer, cifts As Integer
        Do
            cifts = 0
            For i = 1 To Len(ss) - 1
                Sl = Mid(ss, i, 1)
                Sb = Mid(ss, i + 1, 1)
                If Asc(Sl) > Asc(Sb) Then
                    ss = Left(ss, i - 1) & Sb & Sl & Right(ss, Len(ss) - i - 1)
                    cifts = cifts + 1
                End If
            Next
        Loop While cifts <> 0
        MojiNarabiKae = ss
    End Function

    '同類項の計算
    Public Function Calk_DouruiKou(ByVal ss As String) As String
        ' Collects like terms. Each term goes to the first table row with the same letters in
        ' numerator and denominator, or to the first free row, which is marked Null. Fractions add
        ' as a/b + c/d = (a·d + c·b)/(b·d), reduced, so +1x/2+1x/3 gives +5x/6. Rows whose
        ' numerator ends at 0 are left out, so +1x/1+-1x/1 gives an empty string.
        Dim Kbub As Long, Kcou As Long, Kaiget As Long
        Dim KO(100, 4) As String, i As Integer, ii As Integer, k As Integer
        Dim KrSi As String, KrKa As String, KrBo As String, KrS As String
        KrSi = "" : KrKa = "" : KrBo = "" : KrS = ""
        ' A trailing + marks the end of the last term.
        ss = ss & "+"
        '-------------
        For k = 1 To 100
            KO(k, 1) = "Null"
        Next
        '----- 各項を係数と文字に分け、同類項をまとめる
        i = 1
        Do
            ii = InStr(i + 1, ss, "+")
            If ii = 0 Then Exit Do
            Bunkatsu(Mid(ss, i + 1, ii - i - 1), KrSi, KrKa, KrBo, KrS)
            k = 1
            Do
                If KO(k, 1) = "Null" Then
                    KO(k, 1) = KrSi : KO(k, 3) = KrBo : KO(k, 2) = KrKa : KO(k, 4) = KrS
                    Exit Do
                ElseIf (KO(k, 2) = KrKa) And (KO(k, 4) = KrS) Then
                    Kaiget = Val(KrSi) * Val(KO(k, 3)) + Val(KrBo) * Val(KO(k, 1))
                    Kcou = Val(KrBo) * Val(KO(k, 3))
                    Kbub = GCM(Math.Abs(Kaiget), Math.Abs(Kcou))
                    KO(k, 1) = TransForm(Str(Kaiget / Kbub), " ", "", 1)
                    KO(k, 3) = TransForm(Str(Kcou / Kbub), " ", "", 1)
                    Exit Do
                Else
                    k = k + 1
                End If
            Loop
            i = ii
        Loop
        '同類項の計算結果をつなぐ
        k = 1 : ss = ""
        Do Until KO(k, 1) = "Null"
            If KO(k, 1) <> "0" Then
                ss = ss & "+" & KO(k, 1) & KO(k, 2) & "/" & KO(k, 3) & KO(k, 4)
            End If
            k = k + 1
        Loop
        Calk_DouruiKou = ss
    End Function
    '内部式を表示式に戻す
    Public Function Trans_OuterForm(ByVal ss As String) As String
        ' Writes each internal term back in display form: +- becomes -, a coefficient 1 before a
        ' letter is dropped, and /1 is removed. Example: +1x/1+-3/1 becomes x-3. An empty input
        ' gives 0.
        Dim First As Integer, iCom As Integer, iMMC As Integer
        Dim S As String
        Dim Sum As String
        iMMC = 0
        Sum = ""  '立式された文字式の合計
        ss = ss & "+"
        First = InStr(1, ss, "+")
        Do          '"+" ２つの間の項に対して実施
            iCom = InStr(First + 1, ss, "+")
            If iCom = 0 Then Exit Do
            If iCom > 0 Then iCom = iCom - 1
            S = Mid(ss, First, iCom - First + 1)
            If Left(S, 2) = "+-" Then
                S = Right(S, Len(S) - 1)
            End If
            iMMC = InStr(1, S, "/")
            If Mid(S, 2, 1) = "1" And Not Char.IsNumber(Mid(S, 3, 1)) And Not Mid(S, 3, 1) = "/" Then
                S = Left(S, 1) & Right(S, Len(S) - 2)
            End If
            If Right(S, 2) = "/1" Then
                S = Left(S, Len(S) - 2)
            End If
            Sum = Sum & S
            First = iCom + 1

        Loop
        If Left(Sum, 1) = "+" Then Sum = Right(Sum, Len(Sum) - 1)
        If Sum = "" Then Sum = "0"
        Trans_OuterForm = Sum

    End Function

    ''' <summary>
    ''' Builds the display form of a step. For + and -, the operand is appended to both sides after
    ''' SimplePM tidies its signs; for * and /, KakkoRule2 wraps each side as (side)×k or (side)÷k.
    ''' Example: x+2 with -2 becomes x+2-2.
    ''' </summary>
    Public Sub MakeDispShiki(ByRef LeftExp As String, ByRef _
    RightExp As String, ByVal Comm As String)
        Dim KariKakeWaru As String = ""
        Select Case Left(Comm, 1)
            Case "+"
                Comm = Right(Comm, Len(Comm) - 1)
                SimplePM(Comm)
                LeftExp = LeftExp & "+" & Comm
                RightExp = RightExp & "+" & Comm
            Case "-"
                Comm = Right(Comm, Len(Comm) - 1)
                SimplePM(Comm)
                LeftExp = LeftExp & "-" & Comm
                RightExp = RightExp & "-" & Comm
            Case "*"
                KariKakeWaru = Right(Comm, Len(Comm) - 1)
                KakkoRule2(LeftExp, "×", KariKakeWaru)
                KakkoRule2(RightExp, "×", KariKakeWaru)
            Case "/"
                KariKakeWaru = Right(Comm, Len(Comm) - 1)
                KakkoRule2(LeftExp, "÷", KariKakeWaru)
                KakkoRule2(RightExp, "÷", KariKakeWaru)
        End Select
    End Sub
    ''' <summary>
    ''' Collapses adjacent sign pairs; for example, --3 becomes +3 and +-3 becomes -3.
    ''' </summary>
    Public Sub SimplePM(ByRef Com As String)
        TransSign(Com, "+-", "-")
        TransSign(Com, "--", "+")
        TransSign(Com, "++", "+")
        TransSign(Com, "-+", "-")
    End Sub
    ''' <summary>
    ''' Scans from the end backwards and replaces in place, so text to the right of the current
    ''' position is never rescanned.
    ''' </summary>
    Public Sub TransSign(ByRef ss As String, ByVal SerchC As String, _
    ByVal ChangStr As String)
        Dim i As Integer
        i = Len(ss)
        Do While i
            If Mid(ss, i, Len(SerchC)) = SerchC Then
                ss = Left(ss, i - 1) & ChangStr & _
                    Right(ss, Len(ss) - i - Len(SerchC) + 1)
            End If
            i = i - 1
        Loop
    End Sub

    ''' <summary>
    ''' A negative operand is put in brackets, and the side is always bracketed, so x+1 with ×-2
    ''' gives (x+1)×(-2). Com is passed by reference, so MakeDispShiki's second call, for the other
    ''' side, finds the operand already bracketed and does not bracket it again.
    ''' </summary>
    Public Sub KakkoRule2(ByRef Exp As String, ByVal Calk As String, _
    ByRef Com As String)
        If Left(Com, 1) = "-" Then Com = "(" & Com & ")"
        If Left(Exp, 1) = "-" Or InStr(2, Exp, "+") > 0 Or _
            InStr(2, Exp, "-") > 0 Then
            Exp = "(" & Exp & ")" & Calk & Com
        Else
            Exp = "(" & Exp & ")" & Calk & Com
        End If
    End Sub
    '内部式に 足し算・引き算・掛け算・割り算 を施す
    Public Sub MakeInnerShiki(ByRef LeftExp As String, ByVal Relation As String, ByRef _
    RightExp As String, ByVal Comm As String)
        ' Builds the internal form of a step. + and - append the operand in brackets, * puts it in
        ' front as a coefficient, and / puts its reciprocal in front. Examples: *3 gives 3(side),
        ' /3 gives 1/3(side), and /-3 gives -1/3(side). Calk_Bunpai later distributes the
        ' bracketed side.
        Dim KariKakeWaru As String = ""
        Select Case Left(Comm, 1)
            Case "+"
                Comm = Right(Comm, Len(Comm) - 1)
                SimplePM(Comm)
                LeftExp = LeftExp & "+" & "(" & Comm & ")"
                RightExp = RightExp & "+" & "(" & Comm & ")"
            Case "-"
                Comm = Right(Comm, Len(Comm) - 1)
                SimplePM(Comm)
                LeftExp = LeftExp & "-" & "(" & Comm & ")"
                RightExp = RightExp & "-" & "(" & Comm & ")"
            Case "*"
                KariKakeWaru = Right(Comm, Len(Comm) - 1)
                LeftExp = KariKakeWaru & "(" & LeftExp & ")"
                RightExp = KariKakeWaru & "(" & RightExp & ")"
            Case "/"
                KariKakeWaru = Right(Comm, Len(Comm) - 1)
                If Left(KariKakeWaru, 1) = "-" Then
                    KariKakeWaru = "-1" & "/" & Right(KariKakeWaru, Len(KariKakeWaru) - 1)
                ElseIf Left(KariKakeWaru, 2) = "(-" Then
                    KariKakeWaru = "-1" & "/" & Mid(KariKakeWaru, 3, Len(KariKakeWaru) - 3)
                Else
                    KariKakeWaru = "1" & "/" & KariKakeWaru
                End If
                LeftExp = KariKakeWaru & "(" & LeftExp & ")"
                RightExp = KariKakeWaru & "(" & RightExp & ")"
        End Select
    End Sub

    ''' <summary>
    ''' Example: moving 3 from 2x+3＜7 turns the sides into 2x and 7-3. An emptied side becomes 0,
    ''' and False means neither side changed.
    ''' </summary>
    Public Function IKOU(ByRef LeftExp As String, ByRef RightExp As String, _
    ByVal Kou As String) As Boolean
        Dim Expression3 As String
        IKOU = True
        Expression3 = LeftExp
        SubIkou(LeftExp, RightExp, Kou)
        If LeftExp = Expression3 Then
            Expression3 = RightExp
            SubIkou(RightExp, LeftExp, Kou)
            If RightExp = Expression3 Then
                IKOU = False
            End If
        End If
        If RightExp = "" Then RightExp = "0"
        If LeftExp = "" Then LeftExp = "0"

    End Function
    ''' <summary>
    ''' A term without its own sign is taken as positive. At the start of Exp1, the term is removed
    ''' only if it is positive and stands alone up to the next sign. A longer match, such as 3 in
    ''' 3x, sends the search on to the next occurrence.
    ''' </summary>
    Public Sub SubIkou(ByRef Exp1 As String, ByRef Exp2 As String, ByVal Kou As String)
        Dim Fugo As String, SumiPMS As Integer, ss As String
        Fugo = Left(Kou, 1)
        If Fugo = "+" Or Fugo = "-" Then
            Kou = Right(Kou, Len(Kou) - 1)
        Else
            Fugo = "+"
        End If
        SumiPMS = InStr(1, Exp1, Kou)
        Select Case SumiPMS
            Case 0 : Exit Sub
            Case 1
                ss = Mid(Exp1, Len(Kou) + 1, 1)
                If ss = "+" Or ss = "-" Or ss = "" Then
                    If Fugo = "+" Then
                        Exp1 = Right(Exp1, Len(Exp1) - Len(Kou))
                        Exp2 = Exp2 & "-" & Kou
                    End If
                Else
                    SumiPMS = InStr(SumiPMS + 1, Exp1, Kou)
                    subSubIkou(SumiPMS, Exp1, Exp2, Kou, Fugo)
                End If
            Case Is > 1
                subSubIkou(SumiPMS, Exp1, Exp2, Kou, Fugo)
        End Select
        If Left(Exp1, 1) = "+" Then Exp1 = Right(Exp1, Len(Exp1) - 1)
        If Left(Exp2, 1) = "+" Then Exp2 = Right(Exp2, Len(Exp2) - 1)
    End Sub
    ''' <summary>
    ''' When the sign before the term at i equals Fugo and a sign or the end follows it, the term is
    ''' removed with its sign and appended to Exp2 with the opposite sign. Other occurrences are
    ''' tried in turn, so the 3 in x+3y is not taken, because y follows it.
    ''' </summary>
    Public Sub subSubIkou(ByRef i As Integer, ByRef Exp1 As String, _
               ByRef Exp2 As String, ByVal Kou As String, ByVal Fugo As String)
        Dim ss As String, FugoGA As String = ""
        Do While i
            ss = Mid(Exp1, i + Len(Kou), 1)
            If ss = "+" Or ss = "-" Or ss = "" Then
                If Mid(Exp1, i - 1, 1) = Fugo Then
                    If Fugo = "+" Then FugoGA = "-"
                    If Fugo = "-" Then FugoGA = "+"
                    Exp1 = Left(Exp1, i - 2) & Right(Exp1, Len(Exp1) - i - Len(Kou) + 1)
                    Exp2 = Exp2 & FugoGA & Kou
                End If
                If ss = "" Then Exit Do
            End If
            i = InStr(i + 1, Exp1, Kou)
        Loop
    End Sub

    ''' <summary>
    ''' Stores problem i as slot 1 and prints it, on one line, or on three rows when a side has a
    ''' fraction.
    ''' </summary>
    Public Sub MondaiHyoji(ByVal i As Integer)
        Dim LeftExp As String, RightExp As String, Relation As String
        Dim hs As Integer, hk As Integer
        Dim LeftS As String, LeftB As String, LeftK As String
        Dim RightS As String, RightB As String, RightK As String
        LeftExp = ProblemExp(i, 1) : Relation = ProblemExp(i, 2) : RightExp = ProblemExp(i, 3)
        HozonExp(1, LeftExp, RightExp, Relation, LeftExp, RightExp)
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(" 　〈 第 " & i & " 問 〉" & vbCrLf)
        Console.ForegroundColor = ConsoleColor.White
        LeftS = "" : LeftB = "" : LeftK = ""
        hs = JointHenS(LeftExp, LeftS, LeftB, LeftK)
        RightS = "" : RightB = "" : RightK = ""
        hk = JointHenS(RightExp, RightS, RightB, RightK)
        If hs + hk = 0 Then
            Console.WriteLine("  " & LeftB & " " & Relation & " " & RightB & "   ・・・ [1]")
        Else
            Console.WriteLine("  " & LeftS & " 　 " & RightS)
            Console.WriteLine("  " & LeftB & " " & Relation & " " & RightB & "   ・・・ [1]")
            Console.WriteLine("  " & LeftK & " 　 " & RightK)
        End If
    End Sub
    ''' <summary>
    ''' Centres six parts to the width of the wider of ka1 and ka2, counted in full-width units,
    ''' padding with full-width spaces.
    ''' </summary>
    Public Sub ShikiIchi(ByRef shi1 As String, ByRef ka1 As String, ByRef bo1 As String, _
           ByRef shi2 As String, ByRef ka2 As String, ByRef bo2 As String)
        Dim ZenKako As Integer
        Dim k2 As Integer, ka3 As Integer
        ZenKako = ZENBytes(ka1)
        If ZenKako < ZENBytes(ka2) Then ZenKako = ZENBytes(ka2)
        Kazu_ofSpace(ZenKako - ZENBytes(shi1), k2, ka3)
        shi1 = PadSpace("　", k2) & shi1 & PadSpace("　", ka3)
        Kazu_ofSpace(ZenKako - ZENBytes(ka1), k2, ka3)
        ka1 = PadSpace("　", k2) & ka1 & PadSpace("　", ka3)
        Kazu_ofSpace(ZenKako - ZENBytes(bo1), k2, ka3)
        bo1 = PadSpace("　", k2) & bo1 & PadSpace("　", ka3)
        Kazu_ofSpace(ZenKako - ZENBytes(shi2), k2, ka3)
        shi2 = PadSpace("　", k2) & shi2 & PadSpace("　", ka3)
        Kazu_ofSpace(ZenKako - ZENBytes(ka2), k2, ka3)
        ka2 = PadSpace("　", k2) & ka2 & PadSpace("　", ka3)
        Kazu_ofSpace(ZenKako - ZENBytes(bo2), k2, ka3)
        bo2 = PadSpace("　", k2) & bo2 & PadSpace("　", ka3)
    End Sub
    ''' <summary>
    ''' When the gap is odd, the extra space goes after the text; for example, 3 gives 1 before and
    ''' 2 after.
    ''' </summary>
    Public Sub Kazu_ofSpace(ByVal cosu As Integer, ByRef mae As Integer, ByRef ushiro As Integer)
        mae = Int(cosu / 2)
        ushiro = cosu - mae
    End Sub

    '-----  出題のよみこみ（カンマで区切ったCSVファイルから）
    Public Function ReadProblem(ByVal FileName As String) As Integer
        ' Reads the CSV file row by row: the first field is skipped, the second is the problem and
        ' the third the answer. Relations are read from half-width signs: < alone gives ＜, <= or
        ' =< gives ≦, and the same holds for >. Stops after ProbKazu problems and returns the
        ' index after the last stored one.
        Dim iS2 As Integer, BoY As Integer, BoY2 As Integer
        Dim ss3 As String, sspace As Integer, s2 As String
        Dim InitP As Integer, i2 As Integer
        Dim s3 As String, s4 As String
        'テキストファイルオープン
        Using TextFieldParser As New _
          Microsoft.VisualBasic.FileIO.TextFieldParser(FileName)
            'デリミタ(区切り文字)を"," とする
            TextFieldParser.TextFieldType =
              Microsoft.VisualBasic.FileIO.FieldType.Delimited
            TextFieldParser.SetDelimiters(",")
            InitP = 1
            While Not TextFieldParser.EndOfData
                Try
                    'フィールドの読み込み
                    Dim stCurrentRowData() As String = TextFieldParser.ReadFields()
                    i2 = 1 ' 列の位置
                    For Each colVal As String In stCurrentRowData
                        ' Spaces are removed from every field before its signs are located.
                        colVal = TransForm(colVal, " ", "", 1)
                        ' 式表現の判定
                        Select Case i2
                            ' i2 tracks which field of the row is being read. It goes back to 1
                            ' only when an answer field is accepted.
                            Case 1
                                i2 = 2
                            Case 2
                                BoY = InStr(colVal, "<")
                                BoY2 = InStr(colVal, ">")
                                sspace = InStr(colVal, "=")
                                ' Exactly one of < and > must occur; both or neither leave the
                                ' relation empty.
                                If BoY * BoY2 = 0 And BoY + BoY2 > 0 Then 'BOY か BOY2 はゼロ
                                    iS2 = BoY + BoY2
                                    ' With = present as well, iS2 becomes the first and BoY2 the
                                    ' last of the two sign characters, so 2x+1<=5 and 2x+1=<5 both
                                    ' split into 2x+1 and 5.
                                    If sspace > 0 Then
                                        If sspace < iS2 Then
                                            BoY2 = iS2 : iS2 = sspace
                                        Else
                                            BoY2 = sspace
                                        End If
                                        If BoY > 0 Then
                                            ProblemExp(InitP, 2) = "≦"
                                            If sspace < iS2 Then iS2 = sspace
                                        Else
                                            ProblemExp(InitP, 2) = "≧"
                                            If BoY2 < sspace Then BoY2 = sspace
                                        End If
                                    Else
                                        If BoY > 0 Then
                                            ProblemExp(InitP, 2) = "＜"
                                        Else
                                            ProblemExp(InitP, 2) = "＞"
                                        End If
                                        iS2 = BoY + BoY2
                                        BoY2 = iS2
                                    End If
                                    ProblemExp(InitP, 1) = Left(colVal, iS2 - 1)
                                    ProblemExp(InitP, 3) = Right(colVal, Len(colVal) - BoY2)
                                Else
                                    ProblemExp(InitP, 2) = ""
                                End If
                                i2 = 3
                            Case Else
                                BoY = InStr(colVal, "<")
                                BoY2 = InStr(colVal, ">")
                                sspace = InStr(colVal, "=")
                                If BoY * BoY2 = 0 And BoY + BoY2 > 0 Then 'BOY か BOY2 はゼロ
                                    iS2 = BoY + BoY2
                                    If sspace > 0 Then
                                        If sspace < iS2 Then
                                            BoY2 = iS2 : iS2 = sspace
                                        Else
                                            BoY2 = sspace
                                        End If
                                        If BoY > 0 Then
                                            s2 = "≦"
                                            If sspace < iS2 Then iS2 = sspace
                                        Else
                                            s2 = "≧"
                                            If BoY2 < sspace Then BoY2 = sspace
                                        End If
                                    Else
                                        If BoY > 0 Then
                                            s2 = "＜"
                                        Else
                                            s2 = "＞"
                                        End If
                                        iS2 = BoY + BoY2
                                        BoY2 = iS2
                                    End If
                                    s3 = Left(colVal, iS2 - 1)
                                    s4 = Right(colVal, Len(colVal) - BoY2)
                                    Answer(InitP) = s3 & s2 & s4
                                    i2 = 1
                                    InitP = InitP + 1
                                    If InitP > ProbKazu Then Exit While
                                Else
                                    ' An answer field without < or > closes the problem, and
                                    ' Answer is set only when the field ends in T or N.
                                    If BoY + BoY2 = 0 Then   '不定・不能の出題
                                        ss3 = Right(colVal, 1)
                                        If ss3 = "T" Or ss3 = "N" Then Answer(InitP) = ss3
                                        i2 = 1
                                        InitP = InitP + 1
                                        If InitP > ProbKazu Then Exit While
                                    Else
                                        ProblemExp(InitP, 2) = ""
                                    End If
                                End If
                        End Select
                    Next
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    ' A malformed line is reported in a message box and skipped, and reading goes
                    ' on with the next line.
                    MsgBox("Line " & ex.Message & _
                    "is not valid and will be skipped.")
                End Try
            End While
        End Using
        ReadProblem = InitP
    End Function
    ''' <summary>
    ''' Replaces every occurrence of Moto from position i on. The search resumes right after the
    ''' inserted text, so a replacement that itself contains Moto is not replaced again: - to +-
    ''' turns +-2x-3, searched from 3, into +-2x+-3.
    ''' </summary>
    Public Function TransForm(ByVal ss As String, ByVal Moto As String, _
    ByVal Kae As String, ByVal i As Integer) As String
        Dim x As Integer, MotoLen As Integer, KaeLen As Integer
        MotoLen = Len(Moto) : KaeLen = Len(Kae)
        Do
            x = InStr(i, ss, Moto)
            If x = 0 Then Exit Do
            ss = Left(ss, x - 1) & Kae & Right(ss, Len(ss) - MotoLen - x + 1)
            i = x + KaeLen
        Loop While Len(ss) >= i
        Return ss
    End Function

    ''' <summary>
    ''' Prints one numbered expression after a blank line, on three rows when either side has a
    ''' fraction.
    ''' </summary>
    Public Sub ShikiHyoji(ByVal i As Integer, ByVal LeftExp As String, _
            ByVal Futogo As String, ByVal RightExp As String)
        Dim hs As Integer, hk As Integer
        Dim LeftS As String, LeftB As String, LeftK As String
        Dim RightS As String, RightB As String, RightK As String

        LeftS = "" : LeftB = "" : LeftK = ""
        hs = JointHenS(LeftExp, LeftS, LeftB, LeftK)
        RightS = "" : RightB = "" : RightK = ""
        hk = JointHenS(RightExp, RightS, RightB, RightK)
        Console.ForegroundColor = ConsoleColor.White

        Console.WriteLine()
        If hs + hk > 0 Then
            Console.WriteLine("　" & LeftS & "    " & RightS)
            Console.WriteLine("　" & LeftB & " " & Futogo & " " & RightB & _
                "   ・・・ [" & i & "]")
            Console.WriteLine("　" & LeftK & "    " & RightK)
        Else
            Console.WriteLine("　" & LeftB & " " & Futogo & " " & RightB & _
                "   ・・・ [" & i & "]")

        End If
    End Sub

    '== 表示式を分数の形態に応じて、分子・本体・分母の三行に分配する

    Function JointHenS(ByVal Exp As String, ByRef Shi As String, _
            ByRef Ka As String, ByRef Bo As String) As Integer
        ' Returns 1 when the side contains a fraction. A side with × or ÷ is laid out in two
        ' parts, the bracketed expression and the multiplier, each through BunsuShikiTukuri, and
        ' all three rows are padded to the full-width width of the main row. The full-width x
        ' becomes χ, and wide brackets become narrow ones with a space.
        Dim Hen As Integer, KB As String, MainExp As String
        Dim BunShi As String = "", BunKa As String = "", BunBo As String = ""
        KB = ""
        Exp = StrConv(Exp, VbStrConv.Lowercase Or VbStrConv.Wide)   '全てを　小文字、全角　に切り換える
        '分数の有無
        Hen = InStr(Exp, "／")
        If Hen > 0 Then
            JointHenS = 1
        Else
            JointHenS = 0
        End If
        If InStr(Exp, "×") > 0 Then KB = "×"
        If InStr(Exp, "÷") > 0 Then KB = "÷"
        If KB = "" Then
            BunsuShikiTukuri(Exp, Shi, Ka, Bo)
        Else
            '乗・除数の部分
            MainExp = Right(Exp, Len(Exp) - InStr(Exp, KB))
            BunsuShikiTukuri(MainExp, BunShi, BunKa, BunBo)

            Exp = Left(Exp, InStr(Exp, KB) - 1)
            ' Drops the outer brackets that KakkoRule2 put around the side; they are drawn again
            ' as ( … ) on the main row.
            Exp = Mid(Exp, 2, Len(Exp) - 2)  '乗・除かっこ内の除去

            BunsuShikiTukuri(Exp, Shi, Ka, Bo)

            Shi = "　" & Shi
            Ka = "( " & Ka & " )"
            Bo = "　" & Bo
            Shi = Shi & PadSpace("　", ZENBytes(Ka) - ZENBytes(Shi))
            Bo = Bo & PadSpace("　", ZENBytes(Ka) - ZENBytes(Bo))
            Shi = Shi & "　" & BunShi
            Ka = Ka & KB & BunKa
            Bo = Bo & "　" & BunBo
        End If
        Shi = Shi & PadSpace("　", ZENBytes(Ka) - ZENBytes(Shi))
        Bo = Bo & PadSpace("　", ZENBytes(Ka) - ZENBytes(Bo))
        MojiHenkan("ｘ", "χ", Shi, Ka, Bo)
        MojiHenkan("（", "( ", Shi, Ka, Bo)
        MojiHenkan("）", " )", Shi, Ka, Bo)
    End Function

    Public Sub MojiHenkan(ByVal Ato As String, ByVal toB As String, _
            ByRef Shi As String, ByRef Ka As String, ByRef Bo As String)
        Shi = TransForm(Shi, Ato, toB, 1)
        Ka = TransForm(Ka, Ato, toB, 1)
        Bo = TransForm(Bo, Ato, toB, 1)
    End Sub

    ''' <summary>
    ''' Lays out an expression over three rows, piece by piece. KouIchiJohoZen takes off a leading
    ''' sign as a piece of its own, or else the whole first term. A piece without ／ goes straight to
    ''' the main row, and a fraction is matched against the bracket patterns below using positions
    ''' from IchiJoHoZen and KawatoriZen. ［ ］ marks a numerator that spans several characters.
    ''' </summary>
    Function BunsuShikiTukuri(ByRef MainExp As String, ByRef Shi As String, _
            ByRef Ka As String, ByRef Bo As String) As Object

        Dim iMkc As Integer, iUbc As Integer
        Dim KarikomStr As String, Kariko1 As String, Kariko2 As String, KarikomPM As Integer
        Dim ipm As Integer, iSlash As Integer, Arimasu As Object
        Dim ExpLen As Integer, ExpFst As Integer, ExpNxt As Integer
        Dim KarLastC As Integer
        Arimasu = 1
        Do Until MainExp = ""
            KouIchiJohoZen(MainExp, ExpFst, ExpLen)
            If ExpFst = 0 Then
                KarikomStr = Left(MainExp, ExpLen)
                MainExp = Right(MainExp, Len(MainExp) - ExpLen)
            Else
                KarikomStr = Left(MainExp, ExpFst)
                MainExp = Right(MainExp, Len(MainExp) - 1)
            End If
            ' 分数がなければ
            If InStr(KarikomStr, "／") = 0 Then
                If DispCalkRoadHyoji Then Console.WriteLine("<<1>> " & KarikomStr)
                PartsBunsu(KarikomStr, Shi, Ka, Bo)
                KarikomStr = ""
                Arimasu = 0
            End If

            IchiJoHoZen(KarikomStr, iSlash, iMkc, iUbc, ipm)
            KawatoriZen(KarikomStr, ExpNxt, KarLastC)
            ' With no brackets at all, the piece is split at its slash, so ３ｘ／４ gives ３ｘ over ４.
            If KarikomStr <> "" And iSlash > 0 And ExpNxt = KarLastC And iMkc = iUbc Then
                If DispCalkRoadHyoji Then Console.WriteLine("<<2>> " & KarikomStr)
                KarikomStr = TransForm(KarikomStr, "［", "", 1)
                KarikomStr = TransForm(KarikomStr, "］", "", 1)
                IchiJoHoZen(KarikomStr, iSlash, iMkc, iUbc, ipm)
                PartsBunsu(Left(KarikomStr, iSlash - 1), Right(KarikomStr, Len(KarikomStr) - iSlash), Shi, Ka, Bo)
                KarikomStr = ""
            End If

            ' A round group right before the slash is rewrapped in ［ ］ so the next test treats it
            ' as the numerator. ２（ｘ＋１）／３ becomes ２［（ｘ＋１）］／３ and is shown as ２（ｘ＋１） over ３.
            If 0 < ExpNxt And KarLastC + 1 = iSlash And iMkc = iUbc Then
                If DispCalkRoadHyoji Then Console.WriteLine("<<2>>-<<3>> " & KarikomStr)
                KarikomStr = Left(KarikomStr, ExpNxt - 1) & "［（" & _
                        Mid(KarikomStr, ExpNxt + 1, KarLastC - ExpNxt - 1) & _
                        "）］" & Right(KarikomStr, Len(KarikomStr) - KarLastC)
                IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
                KawatoriZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), ExpNxt, KarLastC)
            End If
            ' スラッシュがあって 分母が外にあれば 処理する。
            If KarikomStr <> "" And iSlash > 0 And _
             0 < iMkc And iMkc < ExpNxt And KarLastC < iUbc And iUbc + 1 = iSlash Then
                If DispCalkRoadHyoji Then Console.WriteLine("<<3>> " & KarikomStr)

                KarikomStr = TransForm(KarikomStr, "［", "", 1)
                KarikomStr = TransForm(KarikomStr, "］", "", 1)
                IchiJoHoZen(KarikomStr, iSlash, iMkc, iUbc, ipm)
                PartsBunsu(Left(KarikomStr, iSlash - 1), Right(KarikomStr, Len(KarikomStr) - iSlash), Shi, Ka, Bo)
                KarikomStr = ""
            End If

            ' A ［ ］ group right before the slash is the numerator, and a coefficient in front of
            ' it is moved inside, so ２［ｘ＋１］／３ is shown as ２（ｘ＋１） over ３.
            If KarikomStr <> "" And iSlash > 0 And _
                ExpNxt = KarLastC And 0 < iMkc And iUbc + 1 = iSlash Then
                If iMkc > 1 Then ' 長文の出だし
                    If DispCalkRoadInner Then
                        Console.WriteLine("((5)) a[bx+cy]/d:" & KarikomStr)
                    End If
                    KarikomStr = "［" & Left(KarikomStr, iMkc - 1) & "（" &
                    Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1) &
                    "）］" & Right(KarikomStr, Len(KarikomStr) - iUbc)
                End If
                If DispCalkRoadHyoji Then Console.WriteLine("<<4>> " & KarikomStr)

                IchiJoHoZen(KarikomStr, iSlash, iMkc, iUbc, ipm)
                KawatoriZen(KarikomStr, ExpNxt, KarLastC)
                Kariko1 = Mid(KarikomStr, 2, iUbc - 2)
                Kariko1 = TransForm(Kariko1, "［", "（", 1)
                Kariko1 = TransForm(Kariko1, "］", "）", 1)
                PartsBunsu(Kariko1, Right(KarikomStr, Len(KarikomStr) - iSlash), Shi, Ka, Bo)
                KarikomStr = ""
            End If

            ' スラッシュがあって 分子が外にあれば 処理する。
            If KarikomStr <> "" And iSlash > 0 And ExpNxt = KarLastC _
            And 0 < iMkc And iMkc < iUbc And iUbc + 1 < iSlash Then
                ' A ［ ］ group is followed by more text before the slash. The bracketed part
                ' becomes the fraction and the rest follows on the main row, so ［２］ｘ／３ is shown as
                ' ２ over ３ followed by ｘ.
                If DispCalkRoadHyoji Then Console.WriteLine("<<5>> " & KarikomStr)
                PartsBunsu(Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1), Right(KarikomStr, Len(KarikomStr) - iSlash), Shi, Ka, Bo)
                PartsBunsu(Mid(KarikomStr, iUbc + 1, iSlash - iUbc - 1), Shi, Ka, Bo)
                KarikomStr = ""
            End If
            ' 括弧内を処理する
            If KarikomStr <> "" Then
                KarikomPM = InStr(KarikomStr, "）（")
                ' Two round groups side by side, （…）（…), are each laid out by a recursive call.
                If KarLastC = KarikomPM Then '（X）（X）とする
                    If DispCalkRoadHyoji Then Console.WriteLine("<<7>> " & KarikomStr)
                    Kariko1 = Left(KarikomStr, KarikomPM)
                    If Left(Kariko1, 1) = "（" Then
                        Kariko1 = Mid(Kariko1, 2, Len(Kariko1) - 2)
                    End If
                    KarLastC = KarLastC - 2
                    KarikomStr = Right(KarikomStr, Len(KarikomStr) - KarikomPM)
                    BunsuShikiTukuri(Kariko1, Shi, Ka, Bo)
                    Arimasu = BunsuShikiTukuri(KarikomStr, Shi, Ka, Bo)
                    KarikomStr = ""
                End If
                ' A term ending in a round group, such as ２（ｘ＋１／２）: the part up to （ and the
                ' closing ） go on the main row, and the inside is laid out recursively.
                If 0 < ExpNxt And KarLastC = Len(KarikomStr) Then
                    If DispCalkRoadHyoji Then Console.WriteLine("<<8>> " & KarikomStr)
                    Kariko1 = Left(KarikomStr, ExpNxt)
                    PartsBunsu(Kariko1, Shi, Ka, Bo)
                    Kariko2 = Right(KarikomStr, Len(KarikomStr) - KarLastC + 1)
                    KarikomStr = Mid(KarikomStr, ExpNxt + 1, KarLastC - ExpNxt - 1)
                    Arimasu = BunsuShikiTukuri(KarikomStr, Shi, Ka, Bo)
                    PartsBunsu(Kariko2, Shi, Ka, Bo)
                    KarikomStr = ""
                End If

                ' ［a］（…）／b is rewritten as ［a（…）］／b and laid out again.
                If 1 = iMkc And iUbc + 1 = ExpNxt And KarLastC + 1 = iSlash Then
                    If DispCalkRoadHyoji Then Console.WriteLine("<<9>> " & KarikomStr)
                    KarikomStr = "［" & Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1) _
                        & Mid(KarikomStr, ExpNxt, KarLastC - ExpNxt + 1) & "］" & _
                        Right(KarikomStr, Len(KarikomStr) - KarLastC)
                    BunsuShikiTukuri(KarikomStr, Shi, Ka, Bo)
                    KarikomStr = ""
                End If
            End If


            ' A piece that no pattern matched is printed as 未処理 and is not added to the rows.
            If KarikomStr <> "" Then
                Console.WriteLine("未処理 :" & KarikomStr & ":")
            End If
        Loop
        BunsuShikiTukuri = Arimasu
    End Function
    '　先頭の項の符号と、項の終わりの位置を求める
    Sub KouIchiJohoZen(ByVal Exp As String, ByRef mae As Integer, ByRef ushiro As Integer)
        ' mae is 1 when the expression starts with ＋ or －. ushiro is the position of the last
        ' character of the first term, found at the next sign outside brackets. Example: ３ｘ＋（ａ－ｂ）
        ' gives 0 and 2.
        Dim i2 As Integer, hj As Integer, s As String
        hj = 0
        s = Left(Exp, 1)
        If s = "＋" Or s = "－" Then
            mae = 1
        Else
            mae = 0
        End If
        If mae = 1 Then i2 = 1 Else i2 = 0
        Do
            i2 = i2 + 1
            s = Mid(Exp, i2, 1)
            If s = "（" Or s = "［" Then hj = hj + 1
            If s = "）" Or s = "］" Then hj = hj - 1
        Loop Until (s = "＋" Or s = "－" Or i2 > Len(Exp)) And hj = 0

        ushiro = i2 - 1
    End Sub
    ''' <summary>
    ''' Positions of the first top-level （ and its matching ）, both 0 when there is none. Example:
    ''' （ａ）（ｂ） gives 1 and 3.
    ''' </summary>
    Sub KawatoriZen(ByVal Kou As String, ByRef iMmc As Integer, ByRef iUmc As Integer)
        Dim HJ As Integer, S As String, ii As Integer
        HJ = 0
        iMmc = 0
        iUmc = 0
        If InStr(Kou, "（") = 0 Then Exit Sub
        For ii = 1 To Len(Kou)
            S = Mid(Kou, ii, 1)
            If S = "（" Then
                If HJ = 0 Then iMmc = ii
                HJ = HJ + 1
            End If
            If S = "）" Then
                HJ = HJ - 1
                If HJ = 0 Then
                    iUmc = ii
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth counts only ［ ］, so a ／ inside round brackets still counts as outside. islash is the
    ''' last slash outside ［ ］, iMkc and iUbc bound the last top-level ［ ］ group, and ipm is the
    ''' last sign inside such a group.
    ''' </summary>
    Sub IchiJoHoZen(ByVal Exp As String, ByRef islash As Integer, _
            ByRef iMkc As Integer, ByRef iUbc As Integer, ByRef ipm As Integer)  ' スラッシュ、［ と ］の位置、括弧内の符号
        Dim A As String, ii As Integer, HJ As Integer
        HJ = 0
        islash = 0
        iMkc = 0 : iUbc = 0
        ipm = 0
        For ii = 1 To Len(Exp)
            A = Mid(Exp, ii, 1)
            If (A = "＋" Or A = "－") And HJ > 0 Then ipm = ii
            If A = "［" Then
                If HJ = 0 Then iMkc = ii
                HJ = HJ + 1
            End If
            If HJ = 0 And A = "／" Then islash = ii
            If A = "］" Then
                HJ = HJ - 1
                If HJ = 0 Then iUbc = ii
            End If
        Next

    End Sub


    ''' <summary>
    ''' The scan runs back from the end to the last backslash, so a path ending in \q1.csv shows
    ''' q1.csv.
    ''' </summary>
    Public Sub WindowTitle(ByVal DataFileName As String)
        Dim i As Integer

        i = Len(DataFileName)
        Do
            i = i - 1
        Loop Until Mid(DataFileName, i, 1) = "\"
        DataFileName = Right(DataFileName, Len(DataFileName) - i)
        Console.Title = "一元一次方程式　 問題 File [ " & DataFileName & " ]"

    End Sub
    Public Sub SeiShikiTsukuri(ByVal Exp As String, ByRef Shi As String, _
                    ByRef Ka As String, ByRef Bo As String)
        PartsBunsu(Exp, Shi, Ka, Bo)
        Exp = ""
    End Sub
    '項に分配する PKa:項
    Public Sub PartsBunsu(ByVal PKa As String, ByRef Shi As String, ByRef Ka As String, ByRef Bo As String)
        ' Adds a piece without a fraction to the main row, and as many full-width spaces to the
        ' numerator and denominator rows as the piece has characters, keeping the three rows
        ' aligned.
        Ka = Ka + PKa : Shi = Shi + PadSpace("　", Len(PKa))
        Bo = Bo + PadSpace("　", Len(PKa))
    End Sub
    ' 分数を分配する PShi:分子 PBo:分母
    Public Sub PartsBunsu(ByVal PShi As String, ByVal PBo As String,
    ByRef Shi As String, ByRef Ka As String, ByRef Bo As String)
        ' StringLine runs first because it centres PShi and PBo in place; the centred versions are
        ' then appended above and below the bar.
        Ka = Ka + StringLine(PShi, PBo)
        Shi = Shi + PShi
        Bo = Bo + PBo
    End Sub
    Public Function StringLine(ByRef ChS As String, ByRef ChB As String) As String
        Dim KasU As String, cikan As Integer, Hari As String, S As String
        Dim ii As Integer, ChSLen As Integer, ChBLen As Integer
        Hari = "―"
        ChSLen = Len(ChS) : ChBLen = Len(ChB)
        KasU = ""
        For ii = 1 To Math.Max(ChSLen, ChBLen)
            KasU = KasU + Hari
        Next
        cikan = Math.Abs(ChSLen - ChBLen)
        S = Fix(cikan / 2)
        If ChSLen > ChBLen Then
            If 2 * Fix(cikan / 2) < cikan Then ChB = " " & ChB & " "
            ChB = PadSpace("　", S) & ChB & PadSpace("　", S)
        End If
        If ChSLen < ChBLen Then
            If 2 * Fix(cikan / 2) < cikan Then ChS = " " & ChS & " "
            ChS = PadSpace("　", S) & ChS & PadSpace("　", S)
        End If
        Return KasU
    End Function
    '全角の文字数に換算

    Public Function ZENBytes(ByVal Lk As String) As Integer
        Dim i As Integer, HJ As Integer
        HJ = 0
        For i = Len(Lk) To 1 Step -1
            If i <= Len(Lk) Then
                If Mid(Lk, i, 1) = "(" Or Mid(Lk, i, 1) = ")" Then HJ = HJ + 1
                If Mid(Lk, i, 1) = " " Then HJ = HJ + 1
            End If
        Next
        ZENBytes = CInt(Len(Lk) - HJ / 2)
    End Function
    '文字 Ch を n 個並べる
    Public Function PadSpace(ByVal Ch As String, ByVal n As Integer) As String
        ' An n of zero or less gives an empty string, so negative widths from the layout code add
        ' nothing.
        Dim i As Integer
        PadSpace = ""
        For i = 1 To n
            PadSpace = PadSpace & Ch
        Next
    End Function

    ''' <summary>
    ''' Fills slot i: the display form of LeftExp and RightExp through ForDisp, the internal form of
    ''' LE and RE through ForIn, and the relation. Display then prints the slot when a debug flag is
    ''' on.
    ''' </summary>
    Sub HozonExp(ByVal i As Integer, ByVal LeftExp As String, ByVal RightExp As String,
        ByVal Relation As String, ByVal LE As String, ByVal RE As String)
        MemRelation(i) = Relation
        MemLeftExp(i, 1) = ForDisp(LeftExp) : MemRightExp(i, 1) = ForDisp(RightExp)
        MemLeftExp(i, 2) = ForIn(LE) : MemRightExp(i, 2) = ForIn(RE)
        Display(i)


    End Sub

    ''' <summary>
    ''' Turns stored text into display form. Every [1] is deleted first; then a [ ] group containing
    ''' + or - becomes a round group, and other groups just lose their brackets. Examples: [2x+1]/3
    ''' becomes (2x+1)/3, and [3]x/4 becomes 3x/4.
    ''' </summary>
    Public Function ForDisp(ByVal Exp As String) As String
        Dim ExpMF As Integer, ExpMB As Integer, ExpAF1 As Integer, ExpAF2 As Integer
        Dim iPM As Integer, Infp As Integer
        ExpMF = InStr(Exp, "[1]") : ExpAF1 = 1
        Do Until ExpMF = 0
            If ExpMF > 0 Then
                Exp = Left(Exp, ExpMF - 1) & Right(Exp, Len(Exp) - ExpMF - 2)
                ExpMF = InStr(Exp, "[1]")
            End If
        Loop
        ExpMF = InStr(1, Exp, "[") : ExpMB = InStr(1, Exp, "]") : ExpAF1 = 1
        Do Until ExpMF = 0
            ExpAF2 = InStr(ExpAF1, Exp, "+")   '[ ] より前にある符号を退ける
            iPM = InStr(ExpAF1, Exp, "-")
            If (ExpAF2 < ExpMF Or ExpMB < ExpAF2) And (iPM < ExpMF Or ExpMB < iPM) Then Exit Do
            ExpAF2 = InStr(ExpMF + 1, Exp, "+")
            iPM = InStr(ExpMF + 1, Exp, "-")
            If (ExpMF < ExpAF2 And ExpAF2 < ExpMB) Or (ExpMF < iPM And iPM < ExpMB) Then
                Exp = Left(Exp, ExpMF - 1) & "(" &
                    Mid(Exp, ExpMF + 1, ExpMB - ExpMF - 1) & ")" &
                    Right(Exp, Len(Exp) - ExpMB)
            End If
            ExpMF = InStr(ExpMF, Exp, "[")
            IchiJoHoZen(StrConv(Exp, VbStrConv.Lowercase Or VbStrConv.Wide), Infp, ExpMF, ExpMB, iPM)
            ExpAF1 = ExpMF + 1
        Loop
        Exp = TransForm(Exp, "[", "", 1)
        Exp = TransForm(Exp, "]", "", 1)
        ForDisp = Exp
    End Function

    ''' <summary>
    ''' Turns display text into internal form term by term, recursing into brackets that hold
    ''' fractions. A term without any digit gets coefficient 1, and a fraction with letters becomes
    ''' coefficient/denominator(letters). Examples: x becomes 1x, 3x/4 becomes 3/4(x), and 2(x+1/2)
    ''' becomes 2(1x+1/2).
    ''' </summary>
    Function ForIn(ByVal MainExp As String) As String
        Dim Keisu As String, kariBmmc As String, Henkei As String
        Dim KarikomStr As String
        Dim ipm As Integer, iSlash As Integer, iMkc As Integer, iUbc As Integer
        Dim ExpLen As Integer, ExpFst As Integer, ExpNxt As Integer
        Dim KarLastC As Integer
        kariBmmc = ""
        Do Until MainExp = ""
            KouIchiJohoZen(StrConv(MainExp, VbStrConv.Lowercase Or VbStrConv.Wide), ExpFst, ExpLen)
            If ExpFst = 0 Then
                KarikomStr = Left(MainExp, ExpLen)
                MainExp = Right(MainExp, Len(MainExp) - ExpLen)
            Else
                KarikomStr = Left(MainExp, ExpFst)
                MainExp = Right(MainExp, Len(MainExp) - 1)
            End If
            Henkei = KarikomStr
            CheckOperatorNum(Henkei)
            ' Signs arrive as pieces of their own and are left alone.
            If Henkei = KarikomStr And Henkei <> "+" And Henkei <> "-" Then _
                KarikomStr = "1" & KarikomStr

            If InStr(KarikomStr, "/") = 0 Then
                If DispCalkRoadInner Then
                    Console.WriteLine("((1)) ax+by :" & KarikomStr)
                End If
                kariBmmc = kariBmmc & KarikomStr
                KarikomStr = ""
            End If

            IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
            KawatoriZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), ExpNxt, KarLastC)
            If KarikomStr <> "" And iSlash > 0 And ipm = 0 And ExpNxt = KarLastC Then
                If DispCalkRoadInner Then
                    Console.WriteLine("((2)) a/b,ax/b,[a]x/b,[ax]/b" & vbCrLf & "Exp =" & " " & KarikomStr)
                End If
                KarikomStr = TransForm(KarikomStr, "[", "", 1)
                KarikomStr = TransForm(KarikomStr, "]", "", 1)
                Henkei = KarikomStr
                CheckOperatorNum(Henkei)
                If Henkei <> "/" Then
                    IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
                    If Left(KarikomStr, 1) = Left(Henkei, 1) Then Keisu = "1" Else _
                        Keisu = Left(KarikomStr, iSlash - Len(Henkei))
                    kariBmmc = kariBmmc & Keisu & Right(KarikomStr, Len(KarikomStr) - iSlash + 1) & _
                    "(" & Left(Henkei, Len(Henkei) - 1) & ")"
                Else
                    kariBmmc = kariBmmc & KarikomStr
                End If
                KarikomStr = ""
            End If

            If Not KarikomStr = "" And 0 < iMkc And iUbc + 1 = ExpNxt And KarLastC + 1 = iSlash Then
                If DispCalkRoadInner Then Console.WriteLine("((3<-2>)) [a]( ～ )/b :Exp =" & " " & KarikomStr)

                KarikomStr = Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1) & _
                Right(KarikomStr, Len(KarikomStr) - ExpNxt + 1)
                IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
                KawatoriZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), ExpNxt, KarLastC)
            End If
            If Not KarikomStr = "" And iMkc = iUbc And 0 < ExpNxt And KarLastC + 1 = iSlash Then
                If DispCalkRoadInner Then Console.WriteLine("((3<-1>)) a( ～ )/b :Exp =" & " " & KarikomStr)

                KarikomStr = Left(KarikomStr, ExpNxt - 1) & "[" & Mid(KarikomStr, ExpNxt + 1, KarLastC - ExpNxt - 1) & _
                "]" & Right(KarikomStr, Len(KarikomStr) - KarLastC)
                IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
                KawatoriZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), ExpNxt, KarLastC)
            End If

            If Not KarikomStr = "" And 0 < iMkc And iMkc < iUbc And iUbc + 1 = iSlash And (ExpNxt = KarLastC Or iMkc < ExpNxt) Then

                If DispCalkRoadInner Then Console.WriteLine("((3<0>)) [ ～ ]/b :Exp =" & " " & KarikomStr)

                If iMkc > 1 Then
                    KarikomStr = "[" & Left(KarikomStr, iMkc - 1) _
                    & "(" & ForIn(Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1)) _
                    & ")]" & Right(KarikomStr, Len(KarikomStr) - iUbc)
                    IchiJoHoZen(StrConv(KarikomStr, VbStrConv.Lowercase Or VbStrConv.Wide), iSlash, iMkc, iUbc, ipm)
                End If
                kariBmmc = kariBmmc & "1" & Right(KarikomStr, Len(KarikomStr) - iSlash + 1) & _
                "(" & ForIn(Mid(KarikomStr, iMkc + 1, iUbc - iMkc - 1)) & ")"
                KarikomStr = ""
            End If


            If Not KarikomStr = "" And 0 < ExpNxt And KarLastC = Len(KarikomStr) Then
                If DispCalkRoadInner Then
                    Console.WriteLine("((4)) a( ～ ) :" & vbCrLf & "Exp =" & " " & KarikomStr)
                End If
                kariBmmc = kariBmmc & Left(KarikomStr, ExpNxt)
                kariBmmc = kariBmmc & ForIn(Mid(KarikomStr, ExpNxt + 1, KarLastC - ExpNxt - 1))
                kariBmmc = kariBmmc & ")" '変換式 ここまで
                KarikomStr = ""
            End If

            If Not KarikomStr = "" And ExpNxt = 1 And Mid(KarikomStr, KarLastC + 1, 1) = "(" Then
                If DispCalkRoadInner Then Console.WriteLine("((6)) (a/b)( ～ ) :" & vbCrLf & "Exp =" & " " & KarikomStr)
                kariBmmc = kariBmmc & ForIn(Mid(KarikomStr, 2, KarLastC - 2)) & "(" &
                ForIn(Mid(KarikomStr, KarLastC + 2, Len(KarikomStr) - KarLastC - 2)) & ")"
                KarikomStr = ""
            End If

            ' With the debug flag off, an unmatched term is not printed; it is still left out of
            ' the result, because only kariBmmc is returned.
            If Not KarikomStr = "" Then
                If DispCalkRoadInner Then
                    Console.WriteLine("内部式 未処理 : " & KarikomStr & " :")
                    KarikomStr = ""
                End If
            End If

        Loop
        ForIn = kariBmmc
    End Function
    '正解の 解の範囲(左か右か)を出題する。
    Public Sub Sucyokusen(ByVal Answer As String)
        Dim ss3 As String, KaiGawa As String, BoY As Integer, BoY2 As Integer
        Dim HanteiTop As Integer, BoY3 As Integer, BoY4 As Integer
        Dim LineTop As Integer
        Dim S As String, Seikai As String, FutogoPoint As Integer
        BoY = InStr(Answer, "＞") : BoY2 = InStr(Answer, "＜")
        BoY3 = InStr(Answer, "≧") : BoY4 = InStr(Answer, "≦")
        ' As ReadProblem builds answers, each holds exactly one of the four signs, so the sum of
        ' the four positions is the position of that sign.
        FutogoPoint = BoY + BoY2 + BoY3 + BoY4
        ss3 = Left(Answer, FutogoPoint - 1)
        S = Right(Answer, Len(Answer) - FutogoPoint)
        KaiGawa = "R"
        Console.WriteLine(vbCrLf & "　　正解です。")
        ' KaiGawa is the side of the boundary where the solution lies when the variable stands on
        ' the left: ＞ and ≧ mean right, and ＜ and ≦ mean left.
        If BoY > 0 Or BoY3 > 0 Then KaiGawa = "R"
        If BoY2 > 0 Or BoY4 > 0 Then KaiGawa = "L"
        ' If the part after the sign holds anything besides digits, "/", "+" and "-", the answer
        ' was written number first, as in "3≧x". The sides are swapped and the direction reversed,
        ' so S is the boundary value and KaiGawa the correct side. Both "x≦3" and "3≧x" give L.
        Seikai = S : CheckOperatorNum(Seikai) '　一旦数のみにする
        Seikai = TransForm(Seikai, "/", "", 1) : Seikai = TransForm(Seikai, "+", "", 1)
        Seikai = TransForm(Seikai, "-", "", 1)
        If Seikai <> "" Then
            Seikai = S : S = ss3 : ss3 = Seikai
            If BoY > 0 Or BoY3 > 0 Then KaiGawa = "L"
            If BoY2 > 0 Or BoY4 > 0 Then KaiGawa = "R"
        End If
        ' The boundary value is printed above the marker. In a console that draws each full-width
        ' character two cells wide, seven ― starting at column 10 put the marker at column 24.
        Console.SetCursorPosition(24, Console.CursorTop)
        Console.WriteLine(S)
        LineTop = Console.CursorTop
        Console.SetCursorPosition(10, Console.CursorTop)
        ' An open circle ○ marks a strict inequality, and a filled ● one that includes the
        ' boundary.
        If BoY > 0 Or BoY2 > 0 Then
            Console.WriteLine("―――――――○―――――――")
            Console.ForegroundColor = ConsoleColor.White
            Console.Write(vbCrLf & "　　解の値は、数直線上で、" & S & " " & _
            "より" & vbCrLf & "　左(L) にありますか 右(R) にありますか ？ ")
        End If
        If BoY3 > 0 Or BoY4 > 0 Then
            Console.WriteLine("―――――――●―――――――")
            Console.ForegroundColor = ConsoleColor.White
            Console.Write(vbCrLf & "　　解の値は、数直線上で、" & S & " " & _
            "から" & vbCrLf & "　左(L) にありますか 右(R) にありますか ？ ")

        End If
        Seikai = StrConv(Console.ReadLine, VbStrConv.Lowercase Or VbStrConv.Narrow)
        ' The row just below the reply, where the verdict is printed after the number line is
        ' redrawn; on the last row of the buffer it stays on that row.
        HanteiTop = Math.Min(Console.CursorTop + 1, Console.BufferHeight - 1)
        Select Case Seikai
            Case "左", "ひだり", "L", "l", "left"
                Seikai = "L"
            Case "右", "みぎ", "R", "r", "right"
                Seikai = "R"
        End Select
        ' The solution side is drawn in yellow, the other side in dark yellow.
        If Seikai = "L" Or Seikai = "R" Then
            ' The number line is redrawn in place, with the solution side drawn in full and the
            ' other side dotted, whichever side the learner chose.
            Console.SetCursorPosition(10, LineTop)
            If BoY > 0 Or BoY2 > 0 Then
                If KaiGawa = "L" Then
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.Write("―――――――")
                    Console.ForegroundColor = ConsoleColor.DarkYellow
                    Console.WriteLine("○・・・・・・・")
                End If
                If KaiGawa = "R" Then
                    Console.ForegroundColor = ConsoleColor.DarkYellow
                    Console.Write("・・・・・・・○")
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine("―――――――")
                End If
            End If
            If BoY3 > 0 Or BoY4 > 0 Then
                If KaiGawa = "L" Then
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.Write("―――――――●")
                    Console.ForegroundColor = ConsoleColor.DarkYellow
                    Console.WriteLine("・・・・・・・")
                End If
                If KaiGawa = "R" Then
                    Console.ForegroundColor = ConsoleColor.DarkYellow
                    Console.Write("・・・・・・・")
                    Console.ForegroundColor = ConsoleColor.Yellow
                    Console.WriteLine("●―――――――")
                End If
            End If

            Console.SetCursorPosition(0, HanteiTop)
            If Seikai = KaiGawa Then
                If Seikai = "R" Then Seikai = "　〈 右 〉" Else Seikai = "　　〈 左 〉"
                Console.ForegroundColor = ConsoleColor.Yellow
                Console.WriteLine(" " & Seikai & "　その通りです。" & vbCrLf)
            Else
                If Seikai = "R" Then Seikai = "左" Else Seikai = "右"
                Console.ForegroundColor = ConsoleColor.Magenta
                Console.WriteLine("　　残念、" & Seikai & "側です。" & vbCrLf)
            End If
        Else
            Console.ForegroundColor = ConsoleColor.Yellow
            Console.WriteLine("　　申し訳ありませんが [ " & Seikai & " ] の意味が分かりません。" & vbCrLf)
        End If
    End Sub

    '
    Sub Display(ByVal i As Integer)
        ' Debug output of slot i in both forms. Prints only when DispExpresion or
        ' DispInnerExpresion is set, and leaves the colour at white.
        Console.ForegroundColor = ConsoleColor.Magenta
        If DispExpresion Then
            Console.WriteLine("Disp [No." & i & "] Left: " & MemLeftExp(i, 1) & " " & _
            MemRelation(i) & " " & MemRightExp(i, 1) & " :Right")
        End If
        If DispInnerExpresion Then
            Console.WriteLine("Inner[      Left: " & MemLeftExp(i, 2) & " " &
            MemRelation(i) & " " & MemRightExp(i, 2) & " :Right")
        End If
        If DispExpresion Or DispInnerExpresion Then Console.WriteLine()
        Console.ForegroundColor = ConsoleColor.White
    End Sub
End Module
