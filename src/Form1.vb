''' <summary>
''' Simulates repeated rolls of ten-sided dice with rerolled criticals and writes the results as
''' Shift_JIS text files in a new numbered folder beside the executable. The button handler starts
''' DICE_PROG, which checks the three input boxes and gets a free folder suffix from
''' MAKE_FOLDER_NUMBER. It then creates the folder with MAKE_FOLDER and sends every header and data
''' line through OUTPUT_FILE, which appends one line per call. Per-round detail, per-trial totals,
''' optional damage, a histogram and a summary each go to their own file, all named from the same
''' date and suffix, so the folder must exist before the first write.
''' </summary>
Public Class Form1
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Blocks style lets the bar show the per-trial percentage that DICE_PROG sets as it runs.
        ShoriBar.Style = ProgressBarStyle.Blocks
        DICE_PROG()

    End Sub
    ''' <summary>
    ''' Runs the whole simulation on the UI thread, and any exception inside it, file errors
    ''' included, ends in the one generic message box of the Catch block.
    ''' </summary>
    Sub DICE_PROG()
        Try
            Dim k As Long, j As Long
            Dim Crit_Tsuzuku As Boolean           '全部クリティカルですよ
            Dim Kaime As Long

            Dim Crit_Nankai As Long       'クリティカル値は何回？
            Dim Max As Long, Min As Long
            Dim Damage As Long            '点数/
            Dim Average As Double

            Dim Max_Dice As Long

            Dim Dice_Kazu_Jiyu As Long    '自由にセットしたダイスの個数
            Dim Dice_Crit As Long         'クリティカル値
            Dim Trial_Number As Long       '試行回数
            Dim Foru_name, Foru_number As String
            Dim Time As DateTime
            Dim DICE() As Long, Sentence, Hozon_Koumoku As String

            'クリティカル試行時の入れ物
            Dim Saiyou_Dice As Long

            Dim Kaime_Bar As Long '回目
            Dim Estim_Chikuseki(99) As Long

            Dim Hozon_file, Stck As String

            Crit_Tsuzuku = True
            Sentence = ""

            Dice_Kazu_Jiyu = Val(F_Dice.Text)
            Dice_Crit = Int(Val(F_Crit.Text))

            Trial_Number = Int(Val(F_Trial.Text))
            ' A critical value of 11 or more passes this check but never triggers a reroll,
            ' because the end-of-round test also requires Dice_Crit <= 10.
            If Dice_Kazu_Jiyu > 0 And Dice_Kazu_Jiyu < 100 And Dice_Crit > 1 And Trial_Number > 0 And Trial_Number <= 9999 Then
                ' Slots 1 to Dice_Kazu_Jiyu hold one die each, and slots 0 and Dice_Kazu_Jiyu+1
                ' are only ever zeroed.
                ReDim DICE(Dice_Kazu_Jiyu + 1)   '1から始める

                Hozon_Koumoku = ""

                ' Builds the header columns in the same pass, so three dice give ",D1,D2,D3".
                For j = 0 To Dice_Kazu_Jiyu + 1
                    DICE(j) = 0
                    If j > 0 And j <= Dice_Kazu_Jiyu Then
                        Hozon_Koumoku = Hozon_Koumoku & ",D" & j
                    End If
                Next

                For j = 0 To 99
                    Estim_Chikuseki(j) = 0
                Next

                'フォルダ作る名前
                Time = Today
                ' The year keeps all four digits and month and day are padded to two, giving a
                ' yyyyMMdd base name.
                Foru_name = Format(Year(Time), "00") & Format(Month(Time), "00") & Format(DateAndTime.Day(Time), "00")

                ' The suffix is found before the folder is created, so each run writes into its
                ' own new folder instead of appending to an earlier run's files.
                Foru_number = MAKE_FOLDER_NUMBER(Foru_name)
                Hozon_file = MAKE_FOLDER(Foru_name, Foru_number)

                Hozon_Koumoku = "試行回数,ダイス目" & Hozon_Koumoku
                ' Headers go first because OUTPUT_FILE only ever appends.
                OUTPUT_FILE(Hozon_Koumoku, Hozon_file, Foru_name & "-" & Foru_number & ".csv")           '項目
                OUTPUT_FILE("試行回数,ダイス目", Hozon_file, Foru_name & "-" & Foru_number & "-Lite.csv")         '簡易
                OUTPUT_FILE("ダイス目,出た数", Hozon_file, Foru_name & "-" & Foru_number & "-Est.csv")           '想像
                If Hit_Check.Checked Then  'チェック入っていたらダメージ
                    OUTPUT_FILE("試行回数,命中判定,ダメージ", Hozon_file, Foru_name & "-" & Foru_number & "-Damage.csv")
                End If

                Randomize()
                For Kaime = 1 To Trial_Number       '1回目
                    Crit_Nankai = 0 'クリティカルした回数
                    Crit_Tsuzuku = True

                    Kaime_Bar = Kaime / Trial_Number * 100  '何回目
                    ShoriBar.Value = Kaime_Bar
                    ShoriBar.Update()

                    ' Each pass is one round. In the first round every die is rolled. In later
                    ' rounds only dice that reached Dice_Crit are rerolled and the rest are
                    ' blanked to 0, so a blanked die stays blanked.
                    Do While Crit_Tsuzuku = True
                        Max_Dice = 0
                        For j = 1 To Dice_Kazu_Jiyu               'ダイス個数文ループ
                            If Crit_Nankai > 0 And DICE(j) < Dice_Crit Then 'クリティカルの場合
                                DICE(j) = 0
                                If Asta_Check.Checked Then
                                    Sentence = Sentence & ",**"
                                Else
                                    Sentence = Sentence & ","
                                End If
                            Else
                                DICE(j) = Int(Rnd() * 10) + 1
                                Sentence = Sentence & "," & Format(DICE(j), "00")
                                ' Any die at or above the critical value forces the round maximum
                                ' to 10, even if the die itself is below 10.
                                If DICE(j) >= Dice_Crit Then
                                    Max_Dice = 10
                                ElseIf DICE(j) > Max_Dice Then      '現在のダイスよりも大きければ
                                    Max_Dice = DICE(j)
                                End If
                            End If
                        Next
                        If Max_Dice = 10 And Dice_Crit <= 10 Then                    'クリティカルした時
                            Crit_Nankai = Crit_Nankai + 1          'クリティカルした回数を１増やす
                        Else                                        'クリティカル値ではない。
                            Crit_Tsuzuku = False              'ループ抜け
                        End If
                        ' Each round becomes one detail row: trial number, round maximum, then one
                        ' column per die.
                        Sentence = Kaime & "," & Format(Max_Dice, "00") & Sentence
                        OUTPUT_FILE(Sentence, Hozon_file, Foru_name & "-" & Foru_number & ".csv")           '項目
                        Sentence = ""
                    Loop
                    ' Each critical round adds 10. With crit 8 and two dice, a first round of 9
                    ' and 3 gives maximum 10 and one critical. The second round rerolls only die
                    ' 1, getting 5, and stops, so the result is 1*10+5 = 15.
                    Saiyou_Dice = Crit_Nankai * 10 + Max_Dice         '採用したダイス目
                    Stck = Kaime & "," & Saiyou_Dice                'クリティカル値
                    OUTPUT_FILE(Stck, Hozon_file, Foru_name & "-" & Foru_number & "-Lite.csv")         '簡易
                    If Hit_Check.Checked Then  'チェック入っていたらダメージ
                        Damage = 0
                        ' Damage sums one d10 per critical plus one more, so the result of 15
                        ' above rolls two d10.
                        For k = 1 To Crit_Nankai + 1
                            Damage = Int(Rnd() * 10) + 1 + Damage
                        Next
                        OUTPUT_FILE(Kaime & "," & Format(Saiyou_Dice, "000") & "," & Format(Damage, "000"), Hozon_file, Foru_name & "-" & Foru_number & "-Damage.csv")
                    End If

                    '最大値
                    If Kaime = 1 Then
                        ' The first trial seeds both extremes, because Min starts at 0 and would
                        ' never rise otherwise.
                        Max = Saiyou_Dice
                        Min = Saiyou_Dice
                    Else                             '2回目以降
                        If Saiyou_Dice > Max Then
                            Max = Saiyou_Dice
                        End If
                        If Saiyou_Dice < Min Then
                            Min = Saiyou_Dice
                        End If
                    End If
                    ' Index is Saiyou_Dice-1, so a result of 1 goes to slot 0. Every result of 100
                    ' or more is lumped into slot 99, which the Est file labels 100.
                    If Saiyou_Dice < 100 Then
                        ' The result is at least 1, since the final round always rolls at least
                        ' one die, so the index never drops below 0.
                        Estim_Chikuseki(Saiyou_Dice - 1) = Estim_Chikuseki(Saiyou_Dice - 1) + 1    '想像に加算
                    Else
                        Estim_Chikuseki(99) = Estim_Chikuseki(99) + 1    '最大値だったら意地で
                    End If

                    ' Holds the running sum until the loop ends.
                    Average = Saiyou_Dice + Average
                    For j = 0 To Dice_Kazu_Jiyu + 1
                        DICE(j) = 0     'クリティカル値残ってんけどなんで？
                    Next
                Next
                Average = Average / Trial_Number
                ' Rounds to two decimals, so 12.345 becomes Int(1235)/100 = 12.35.
                Average = Int(Average * 100 + 0.5) / 100

                '計算終わり
                OUTPUT_FILE("試行回数：" & Trial_Number, Hozon_file, Foru_name & "-" & Foru_number & "-SuperLite.txt")   'スーパー簡易
                OUTPUT_FILE("最大値：" & Max, Hozon_file, Foru_name & "-" & Foru_number & "-SuperLite.txt")       '最大値
                OUTPUT_FILE("最小値：" & Min, Hozon_file, Foru_name & "-" & Foru_number & "-SuperLite.txt")       '最少値
                OUTPUT_FILE("平均値：" & Average, Hozon_file, Foru_name & "-" & Foru_number & "-SuperLite.txt")   '平均値

                For j = 0 To 99
                    ' Labels run 001 to 100, one above the slot index.
                    OUTPUT_FILE(Format(j + 1, "000") & "," & Estim_Chikuseki(j), Hozon_file, Foru_name & "-" & Foru_number & "-Est.csv")           '想像
                Next
                ' The quotes keep a path that contains spaces as a single explorer argument.
                Process.Start("explorer.exe", """" & Hozon_file & """")
            Else
                ' Only the first failing check is reported, tested in the order dice count,
                ' critical value, trial count.
                If Dice_Kazu_Jiyu <= 0 Or Dice_Kazu_Jiyu >= 100 Then
                    MsgBox("ダイスの個数エラー" & vbCrLf & "ダイスの個数は１～９９の整数にしてください")
                ElseIf Dice_Crit <= 1 Then
                    MsgBox("クリティカル値エラー" & vbCrLf & "クリティカル値は２以上の整数にしてください")
                Else
                    MsgBox("試行回数エラー" & vbCrLf & "試行回数は１～９９９９の整数にしてください")
                End If
            End If
        Catch ex As Exception
            MsgBox("不明なエラーです。" & vbCrLf & "このソフトを再起動してください")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the three-digit suffix of the first numbered folder for this date that Dir does not
    ''' find beside the executable. If -001 and -002 exist, it returns "003".
    ''' </summary>
    Function MAKE_FOLDER_NUMBER(Foru As String) As String      'フォルダ作成名
        Dim kazoe As String
        Dim folder_kazu As Long
        folder_kazu = 0
        kazoe = ""

        ' The first test uses an empty path, and each later test probes the folder with the next
        ' suffix.
        Do While Dir(kazoe, FileAttribute.Directory) <> ""
            folder_kazu = folder_kazu + 1
            kazoe = My.Application.Info.DirectoryPath & "\" & Foru & "-" & Format(folder_kazu, "000")
        Loop
        Return Format(folder_kazu, "000")

    End Function

    Function MAKE_FOLDER(Foru As String, Number As String) As String       'フォルダ作成
        Dim Stk As String

        ' Builds the same path that MAKE_FOLDER_NUMBER probed, so the returned suffix maps to this
        ' folder.
        Stk = My.Application.Info.DirectoryPath & "\" & Foru & "-" & Number
        My.Computer.FileSystem.CreateDirectory(Stk)
        Return Stk

    End Function

    Sub OUTPUT_FILE(Out As String, File_ad As String, File_name As String)       '出力
        ' Opens in append mode with Shift_JIS for each call: it writes one line and closes, and
        ' creates the file on first use.
        Using sw As New System.IO.StreamWriter(File_ad & "\" & File_name, True,
                                              System.Text.Encoding.GetEncoding("shift_jis"))
            sw.WriteLine(Out)
        End Using
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '2011年11月15日.ダメージ処理を追加
        '2012103日20日アスタリックを"**"に
        '2012-09-30外部用にSuperLite外部用
        'フォームの大きさを変えられないようにする
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
    End Sub

End Class
