Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Xunit

' Uses Form1 as a person would: fields typed, Enter pressed, and the files of the run read back
' and held to the rules in the comments of Form1.vb. The dice are random, so no fixed numbers.
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Dated run folders are searched for beside the assembly that holds Form1, and Dispose deletes
    ''' from the same place.
    ''' </summary>
    Private Shared ReadOnly Here As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    ''' <summary>
    ''' xUnit builds a fresh instance for each test, so this snapshot is taken before that test
    ''' runs, and NewFolders reports only the folders the test made.
    ''' </summary>
    Private ReadOnly Before As String() = DatedFolders()
    Private ReadOnly Window As New Form1

    Private Shared Function DatedFolders() As String()
        ' The pattern matches eight characters, a dash and three more, such as a date and a
        ' three-digit counter; the helper folder "explorer-check" does not match, so it is never
        ' counted.
        Return Directory.GetDirectories(Here, "????????-???")
    End Function

    Private Function NewFolders() As String()
        ' Ordering by name keeps the result stable between calls, which the single-folder and
        ' next-folder assertions rely on.
        Return DatedFolders().Except(Before).OrderBy(Function(f) f).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
        ' Only folders made during this test are deleted, so folders that were there before are
        ' left alone.
        For Each folder In NewFolders()
            Directory.Delete(folder, True)
        Next
    End Sub

    ' Types the fields, presses Enter and returns the text of the message box that showed, if any.
    Private Function Run(dice As String, crit As String, trials As String,
                         Optional asta As Boolean = False, Optional hit As Boolean = False) As String
        Window.Show()
        Window.Controls("F_Dice").Text = dice
        Window.Controls("F_Crit").Text = crit
        Window.Controls("F_Trial").Text = trials
        CType(Window.Controls("Asta_Check"), CheckBox).Checked = asta
        CType(Window.Controls("Hit_Check"), CheckBox).Checked = hit
        Dim shown As String = Nothing
        ' The message box is modal and blocks PerformClick until it closes, so a timer polls every
        ' 100 ms from inside the box's message loop, reads its text and closes it.
        Using watch As New Timer With {.Interval = 100}
            AddHandler watch.Tick,
                Sub()
                    ' Any open form other than Window is taken to be the message box.
                    Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot Window)
                    If box Is Nothing Then Return
                    ' The text comes from a private field found by reflection; a form without a
                    ' field of that name would make GetField return Nothing and this call throw.
                    shown = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                    box.Close()
                End Sub
            watch.Start()
            ' PerformClick returns only after the click handler has finished, so shown stays
            ' Nothing when no box appeared.
            Window.AcceptButton.PerformClick()
        End Using
        Return shown
    End Function

    Private Shared Function Lines(folder As String, suffix As String) As String()
        ' Each file is named after its folder plus a suffix and is read as Shift_JIS.
        Return File.ReadAllLines(Path.Combine(folder, Path.GetFileName(folder) & suffix), Encoding.GetEncoding("shift_jis"))
    End Function

    ' Holds the main file's round lines to the rules and returns each trial's adopted value and
    ' number of criticals.
    Private Shared Function CheckRounds(folder As String, dice As Integer, crit As Integer, trials As Integer,
                                        dropped As String) As List(Of Integer())
        Dim rounds = Lines(folder, ".csv")
        ' With dice = 3 the header must be "試行回数,ダイス目,D1,D2,D3".
        Assert.Equal("試行回数,ダイス目" & String.Concat(Enumerable.Range(1, dice).Select(Function(d) ",D" & d)), rounds(0))
        Dim results As New List(Of Integer())
        Dim previous As String() = Nothing    ' the last round of this trial, while it was critical
        Dim crits = 0
        For Each line In rounds.Skip(1)
            Dim cells = line.Split(","c)
            Assert.Equal(dice + 2, cells.Length)
            ' Every round of one trial repeats the same number, because results grows only when a
            ' trial ends.
            Assert.Equal(CStr(results.Count + 1), cells(0))
            Dim faces As New List(Of Integer)
            For d = 2 To dice + 1
                ' A die is rolled on the first round of a trial, or when it was rolled and reached
                ' crit on the previous round; otherwise its cell must hold the dropped marker. The
                ' marker test also keeps CInt away from "" and "**".
                If previous Is Nothing OrElse (previous(d) <> dropped AndAlso CInt(previous(d)) >= crit) Then
                    Assert.Matches("^(0[1-9]|10)$", cells(d))
                    faces.Add(CInt(cells(d)))
                Else
                    Assert.Equal(dropped, cells(d))
                End If
            Next
            Dim critical = faces.Any(Function(f) f >= crit)
            ' The second cell is 10 if any face reaches crit, else the highest face; faces 03 and
            ' 07 with crit 8 give "07".
            Assert.Equal(If(critical, 10, faces.Max()).ToString("00"), cells(1))
            If critical Then
                crits += 1
                previous = cells
            Else
                ' The adopted value is ten per critical round plus the last round's highest face:
                ' two critical rounds ending on 6 give 26, with 2 criticals.
                results.Add({crits * 10 + faces.Max(), crits})
                crits = 0
                previous = Nothing
            End If
        Next
        ' The file may not end in the middle of a trial.
        Assert.Null(previous)
        Assert.Equal(trials, results.Count)
        Return results
    End Function

    ' Holds the Lite, Est and SuperLite files to the adopted values.
    Private Shared Sub CheckSummaries(folder As String, results As List(Of Integer()))
        Dim adopted = results.Select(Function(r) r(0)).ToArray()
        Assert.Equal({"試行回数,ダイス目"}.Concat(adopted.Select(Function(a, i) (i + 1) & "," & a)), Lines(folder, "-Lite.csv"))
        ' Est has rows 001 to 100 counting adopted values equal to each k; values above 100 are
        ' counted in row 100, so 117 lands there.
        Assert.Equal({"ダイス目,出た数"}.Concat(Enumerable.Range(1, 100).Select(
            Function(k) k.ToString("000") & "," & adopted.Count(Function(a) Math.Min(a, 100) = k))), Lines(folder, "-Est.csv"))
        Dim super = Lines(folder, "-SuperLite.txt")
        Assert.Equal({"試行回数：" & adopted.Length, "最大値：" & adopted.Max(), "最小値：" & adopted.Min()}, super.Take(3))
        Assert.StartsWith("平均値：", super(3))
        ' Substring(4) skips the four-character label, and the window allows about half a
        ' hundredth either way, so the printed mean may be rounded.
        Assert.InRange(CDbl(super(3).Substring(4)), adopted.Average() - 0.0051, adopted.Average() + 0.005)
        Assert.Equal(4, super.Length)
    End Sub

    <Fact>
    Sub Start_OpensTheWindowAndClosingItEndsTheProgram()
        Dim title As String = Nothing, border As FormBorderStyle, enterClicks As Boolean
        Using watch As New Timer With {.Interval = 100}
            AddHandler watch.Tick,
                Sub()
                    Dim main = Application.OpenForms.OfType(Of Form1).FirstOrDefault()
                    If main Is Nothing Then Return
                    title = main.Text
                    border = main.FormBorderStyle
                    ' Pressing Enter must click Button1.
                    enterClicks = main.AcceptButton Is main.Controls("Button1")
                    main.Close()
                End Sub
            watch.Start()
            ' Runs the program's own entry point, which returns once the timer has closed the
            ' window.
            GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using
        Assert.Equal("ダブクロール v1.00", title)
        Assert.Equal(FormBorderStyle.FixedSingle, border)
        Assert.True(enterClicks)
    End Sub

    <Fact>
    Sub Simulate_WritesTheFourFilesByTheRules()
        Assert.Null(Run("5", "8", "300"))
        Dim folder = Assert.Single(NewFolders())
        Dim name = Path.GetFileName(folder)
        Assert.Matches("^" & Today.ToString("yyyyMMdd") & "-\d{3}$", name)
        ' Ordinal order puts "-" before ".", so the main .csv file sorts last.
        Assert.Equal({name & "-Est.csv", name & "-Lite.csv", name & "-SuperLite.txt", name & ".csv"},
                     Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f, StringComparer.Ordinal))
        CheckSummaries(folder, CheckRounds(folder, 5, 8, 300, ""))
        ' Seeded once a run, the dice never roll the same twelve faces in a row twice.
        Dim faces = Lines(folder, ".csv").Skip(1).SelectMany(Function(l) l.Split(","c).Skip(2)).Where(Function(c) c <> "").ToArray()
        ' Every window of twelve consecutive faces must be distinct, so the number of distinct
        ' windows equals the number of windows.
        Assert.Equal(faces.Length - 11, Enumerable.Range(0, faces.Length - 11).Select(Function(i) String.Join(",", faces, i, 12)).Distinct().Count())
        Assert.Equal(100, CType(Window.Controls("ShoriBar"), ProgressBar).Value)
    End Sub

    <Fact>
    Sub SecondRun_MakesTheNextFolderAndLeavesTheFirst()
        Assert.Null(Run("3", "9", "20"))
        Dim first = Assert.Single(NewFolders())
        ' The files are reread on each call in path order, so both snapshots compare like with
        ' like.
        Dim contents = Function() Directory.GetFiles(first).OrderBy(Function(f) f).Select(AddressOf File.ReadAllText).ToArray()
        Dim kept = contents()
        Assert.Null(Run("3", "9", "20"))
        Dim second = Assert.Single(NewFolders().Except({first}))
        ' The counter goes up by one and stays three digits, so -004 is followed by -005.
        Assert.Equal(first.Remove(first.Length - 3) & (CInt(first.Substring(first.Length - 3)) + 1).ToString("000"), second)
        ' The second run must not touch the first folder's files.
        Assert.Equal(kept, contents())
    End Sub

    <Fact>
    Sub Asta_MarksDroppedDiceWithTwoAsterisks()
        Assert.Null(Run("6", "5", "50", asta:=True))
        Dim folder = Assert.Single(NewFolders())
        CheckRounds(folder, 6, 5, 50, "**")
        Assert.Contains(Lines(folder, ".csv"), Function(l) l.Contains(",**"))
    End Sub

    <Fact>
    Sub Hit_AlsoWritesOneDamageDiePerCriticalPlusOne()
        Assert.Null(Run("4", "7", "100", hit:=True))
        Dim folder = Assert.Single(NewFolders())
        Dim results = CheckRounds(folder, 4, 7, 100, "")
        Dim damage = Lines(folder, "-Damage.csv")
        Assert.Equal("試行回数,命中判定,ダメージ", damage(0))
        Assert.Equal(results.Count + 1, damage.Length)
        For i = 0 To results.Count - 1
            Dim cells = damage(i + 1).Split(","c)
            ' Each damage row carries the trial number and that trial's adopted value padded to
            ' three digits.
            Assert.Equal({CStr(i + 1), results(i)(0).ToString("000")}, cells.Take(2))
            Assert.Matches("^\d{3}$", cells(2))
            ' One die is rolled per critical plus one, each from 1 to 10, so two criticals allow a
            ' total from 3 to 30.
            Assert.InRange(CInt(cells(2)), results(i)(1) + 1, 10 * (results(i)(1) + 1))
        Next
    End Sub

    <Fact>
    Sub CriticalValueAboveTen_NeverCrits()
        ' No face goes above 10, so a crit of 11 is never reached; every trial has zero criticals
        ' and its damage is a single die.
        Assert.Null(Run("10", "11", "100", hit:=True))
        Dim folder = Assert.Single(NewFolders())
        Assert.All(CheckRounds(folder, 10, 11, 100, ""), Sub(r) Assert.Equal(0, r(1)))
        Assert.All(Lines(folder, "-Damage.csv").Skip(1), Sub(l) Assert.InRange(CInt(l.Split(","c)(2)), 1, 10))
    End Sub

    <Theory>
    <InlineData("", "8", "10", "ダイスの個数エラー")>
    <InlineData("100", "8", "10", "ダイスの個数エラー")>
    <InlineData("5", "1", "10", "クリティカル値エラー")>
    <InlineData("5", "8", "0", "試行回数エラー")>
    <InlineData("5", "8", "10000", "試行回数エラー")>
    Sub InputError_ShowsItsMessageAndMakesNoFolder(dice As String, crit As String, trials As String, message As String)
        ' The message must begin with the error text followed by CRLF.
        Assert.StartsWith(message & vbCrLf, Run(dice, crit, trials))
        Assert.Empty(NewFolders())
    End Sub

    <Fact>
    Sub GoodRun_HandsTheNewFolderToTheFileManager()
        ' An explorer.exe of the test's own, first on PATH, notes the argument it was given.
        Dim bin = Directory.CreateDirectory(Path.Combine(Here, "explorer-check")).FullName
        Dim note = Path.Combine(bin, "folder.txt")
        File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & note & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "explorer.exe") & """").WaitForExit()
        Dim searched = Environment.GetEnvironmentVariable("PATH")
        ' Putting the helper folder first on PATH makes it found ahead of any other explorer.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & searched)
        Try
            Assert.Null(Run("2", "9", "5"))
        Finally
            ' PATH is restored even if Run throws.
            Environment.SetEnvironmentVariable("PATH", searched)
        End Try
        Dim folder = Assert.Single(NewFolders())
        ' The script runs as a separate process, so the note file is polled for up to about ten
        ' seconds.
        For wait = 1 To 100
            If File.Exists(note) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Backslashes are turned into forward slashes so a Windows-style path still compares
        ' equal.
        Assert.Equal(folder, File.ReadAllText(note).Replace("\", "/"))
        ' The helper folder does not match the dated pattern, so it has to be deleted here.
        Directory.Delete(bin, True)
    End Sub
End Class
