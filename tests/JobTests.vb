''' <summary>
''' The jobs each program offers, run through its forms as a user runs them. The three programs
''' share the forms, so each job is one test over all three.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Each case builds its own MondrianApp, which makes fresh instances of the five forms and a
    ''' fresh output folder. Three apps are used here because each path leaves its forms in a
    ''' different state.
    ''' </summary>
    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub BeginOpensTheMainInterfaceAndCancelCloses(ByVal program As String)
        ' Begin ticks the single-run radio button and clicks cmdBegin. A single run is expected to
        ' show the main form, hide Initial, and keep the batch-file browse button disabled.
        Dim alone As New MondrianApp(program)
        alone.Begin(batch:=False)
        Assert.True(alone.Form("IntfcMain").Visible)
        Assert.False(alone.Form("Initial").Visible)
        Assert.False(alone.Ctl("IntfcMain", "CmdBrowseBfile").Enabled)
        Assert.False(alone.Ctl("IntfcMain", "CmdRunBegin").Enabled)   'nothing to run before Finalize

        ' A batch start is the only case where the batch file can be chosen, so both its browse
        ' button and its text box are expected to be enabled.
        Dim batch As New MondrianApp(program)
        batch.Begin(batch:=True)
        Assert.True(batch.Ctl("IntfcMain", "CmdBrowseBfile").Enabled)
        Assert.True(batch.Ctl("IntfcMain", "txtBatchfile").Enabled)

        ' Begin is never called on this path: Initial is shown directly and cancelled. The form is
        ' expected to be disposed, not merely hidden, and the main interface is never shown.
        Dim cancelled As New MondrianApp(program)
        cancelled.Form("Initial").Show()
        cancelled.Click("Initial", "CmdCancel")
        Assert.True(cancelled.Form("Initial").IsDisposed)
        Assert.False(cancelled.Form("IntfcMain").Visible)
    End Sub

    ''' <summary>
    ''' Browse puts the path on the named dialog before the click and closes any modal form after
    ''' 300 ms. The program is therefore expected to take the path it keeps from the dialog itself.
    ''' </summary>
    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub BrowseSetsEachInputFileAndTheOutputFolder(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.Begin(batch:=True)
        Dim folder As String = Path.Combine(app.Output, "chosen")
        app.Browse("CmdBrowsePfile", "OpenFileDialog1", "p.txt")
        app.Browse("CmdBrowseSfile", "OpenFileDialog2", "s.txt")
        app.Browse("CmdBrowseBfile", "OpenFileDialog3", "b.txt")
        app.Browse("CmdBrowseCfile", "OpenFileDialog4", "c.txt")
        app.Browse("CmdBrowseOfolder", "FolderBrowserDialog1", folder)
        ' The dialogs are numbered in the order para, seed, batch, scenario. Each chosen path must
        ' land in its module field, and the folder must land in outputfolder.
        Assert.Equal({"p.txt", "s.txt", "b.txt", "c.txt", folder},
                     {app.Value("parafile"), app.Value("seedfile"), app.Value("batchfile"), app.Value("scenariofile"), app.Value("outputfolder")})
        Assert.Equal("c.txt", app.Ctl("IntfcMain", "txtScenariofile").Text)
        Assert.Equal(folder, app.Ctl("IntfcMain", "TxtOutputfolder").Text)
        ' The results path is expected to be the chosen folder joined to the file name with a
        ' backslash, so the comparison is built the same way rather than with Path.Combine.
        Assert.Equal(folder & "\MondrianResultsBGC.txt", app.Value("outfile11"))
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub FinalizeReadsAllInputsLocksTheChoicesAndEnablesRun(ByVal program As String)
        Dim app As New MondrianApp(program)
        app.Begin(batch:=True)
        app.Click("IntfcMain", "CmdFinalize")
        ' With the shipped inputs, Finalize is expected to echo the parameters (relGrate among
        ' them) to ParaOut and at least five lines to BatchOut. It should also find three subsets,
        ' matching the three subsets the batch run test expects.
        Assert.Contains(app.Result("ParaOut"), Function(l) l.Contains("relGrate"))
        Assert.True(app.Result("BatchOut").Length >= 5)
        Assert.Equal(3, app.Value("ninsubset"))
        ' Once the inputs are read, the site settings, the output folder and Finalize itself are
        ' locked. Run becomes the only way on.
        Assert.False(app.Ctl("IntfcMain", "GbxSite").Enabled)
        Assert.False(app.Ctl("IntfcMain", "CmdBrowseOfolder").Enabled)
        Assert.False(app.Ctl("IntfcMain", "CmdFinalize").Enabled)
        Assert.True(app.Ctl("IntfcMain", "CmdRunBegin").Enabled)

        'A batch file that changes all 15 parameters, with no 0 to end the list.
        Dim idx = {11, 12, 13, 14, 15, 21, 22, 23, 24, 25, 31, 32, 33, 34, 35}
        Dim full As New MondrianApp(program)
        Dim b As String = Path.Combine(full.Output, "batch15.txt")
        ' The file has five LF-separated lines: a quoted title, a quoted "c", an index row
        ' starting with 1, a name row starting with 0, and a value row starting with 1. For index
        ' 11 the name row gains , "p11" and the value row gains , 1011.
        File.WriteAllText(b, String.Join(vbLf, {"""all 15""", """c""", "1, " & String.Join(", ", idx),
            "0" & String.Concat(idx.Select(Function(i) ", ""p" & i & """")), "1" & String.Concat(idx.Select(Function(i) ", " & (1000 + i)))}))
        full.Begin(batch:=True)
        ' The browse swaps the shipped batch file for the one just written before Finalize reads
        ' the inputs.
        full.Browse("CmdBrowseBfile", "OpenFileDialog3", b)
        full.Click("IntfcMain", "CmdFinalize")
        ' ParaRevise is called with 1 as a Short, matching the single value row. Every listed
        ' index must then hold 1000 plus itself, so even the last one, 35, must read 1035.
        full.CallSub("ParaRevise", CShort(1))
        Assert.All(idx, Sub(i) Assert.Equal(1000 + i, full.At("ParaValue", i)))
    End Sub

    ''' <summary>
    ''' The third argument is the name of the additional file each program writes with details on:
    ''' Sp1 for Mondrian40 and Mondrian42, BrVis for Mondrian43.
    ''' </summary>
    <Theory, InlineData("Mondrian40", "Sp1"), InlineData("Mondrian42", "Sp1"), InlineData("Mondrian43", "BrVis")>
    Public Sub SingleRunMapsTheGridWritesEveryYearAndEndsWithTheEndMessage(ByVal program As String, ByVal extra As String)
        Dim app As New MondrianApp(program)
        Dim paints As Integer
        ' The paint handler and the two controls are taken before the run, so the state they reach
        ' by its end can be checked.
        AddHandler app.Form("Progress").Paint, Sub() paints += 1
        Dim bar = CType(app.Ctl("Progress", "ProgressBar1"), ProgressBar)
        Dim year = app.Ctl("Progress", "lblYear")
        app.RunAll(batch:=False, details:=True)

        ' By the comment on the row count, the shipped inputs give 2 runs of 3 years. So the bar
        ' and the year label are expected to end at 3, and the form to repaint at least three
        ' times.
        Assert.True(paints >= 3)
        Assert.Equal(3, bar.Value)
        Assert.Equal("Year = 3", year.Text)
        Assert.True(app.Form("EndMsg").Visible)
        ' BGCRows keeps only lines with more than 20 columns that start with an integer. Header
        ' and description lines therefore drop out.
        Dim rows = app.BGCRows()
        Assert.Equal(6, rows.Count)   '2 stochastic runs of 3 years
        Assert.DoesNotContain(app.Result("ResultsBGC"), Function(l) l.Contains("NaN"))
        For Each f In {"PGR", "LFASpp", extra}
            Assert.True(File.Exists(Path.Combine(app.Output, "MondrianResults" & f & ".txt")), f)
        Next
        'Each additional file opens with its own description.
        Assert.Contains(app.Result("Results" & extra), Function(l) l.Contains(If(extra = "Sp1", "detailed results for species 1", "clonal branching")))
        Assert.Contains(app.Result("ResultsLFASpp"), Function(l) l.Contains("Logical Flow Analysis"))

        'C and N balance stay constant over a run, while plants fix C (CBal, NBal sit before the error columns).
        Dim tail As Integer = If(program = "Mondrian43", 21, 20)
        For Each r In rows
            ' CBal may drift by one part in ten thousand of the first row's value, while NBal gets
            ' a fixed allowance of 0.5.
            Assert.Equal(CDbl(rows(0)(r.Length - tail - 1)), CDbl(r(r.Length - tail - 1)), 1.0E-4 * CDbl(rows(0)(r.Length - tail - 1)))
            Assert.Equal(CDbl(rows(0)(r.Length - tail)), CDbl(r(r.Length - tail)), 0.5)
        Next
    End Sub

    <Theory, InlineData("Mondrian40"), InlineData("Mondrian42"), InlineData("Mondrian43")>
    Public Sub BatchSetRunsEachSubsetWithItsChangedValues(ByVal program As String)
        Dim app As New MondrianApp(program)
        ' A batch set reports on LRSProgress rather than Progress, so this is the bar that must
        ' reach one step per run.
        Dim bar = CType(app.Ctl("LRSProgress", "ProgressBar1"), ProgressBar)
        app.RunAll(batch:=True, details:=False)
        Assert.Equal(6, bar.Value)   '3 subsets x 2 runs
        Assert.True(app.Form("EndMsg").Visible)
        Dim rows = app.BGCRows()
        ' 18 rows are 3 subsets times 2 runs times 3 years.
        Assert.Equal(18, rows.Count)
        'The first changed value closes each row's list of 15; each subset's six rows carry its own.
        Dim firstChange = rows.Select(Function(r) r(r.Length - 15)).ToList()
        ' Three distinct values overall, and one value in each block of six consecutive rows,
        ' means the rows come grouped by subset in order.
        Assert.Equal(3, firstChange.Distinct().Count())
        Assert.All(Enumerable.Range(0, 3), Sub(k) Assert.Single(firstChange.Skip(6 * k).Take(6).Distinct()))
    End Sub

    ''' <summary>
    ''' Closing is tested in a child process because the button is expected to end the process it
    ''' runs in. Each program is covered from both the main form (CmdClose) and the end message
    ''' (cmdClose).
    ''' </summary>
    <Theory>
    <InlineData("Mondrian40", "IntfcMain", "CmdClose"), InlineData("Mondrian42", "EndMsg", "cmdClose"), InlineData("Mondrian43", "IntfcMain", "CmdClose")>
    <InlineData("Mondrian40", "EndMsg", "cmdClose"), InlineData("Mondrian42", "IntfcMain", "CmdClose"), InlineData("Mondrian43", "EndMsg", "cmdClose")>
    Public Sub CloseAndExitEndsTheProgram(ByVal program As String, ByVal form As String, ByVal button As String)
        ' The child runs this test assembly under mono, entering CloseAndExit.Main with the
        ' program, form and button as arguments. Both of its output streams are captured.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mondrian.Tests.exe") & """ " & program & " " & form & " " & button) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(start)
            Dim said As String = p.StandardOutput.ReadToEnd()
            Dim errors As String = p.StandardError.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            ' Empty output means Main never got past the click. Exit code 0 rather than Main's 3
            ' shows the process ended inside it, and on failure the child's error text becomes the
            ' assertion message.
            Assert.Equal("", said)
            Assert.True(p.ExitCode = 0, errors)
        End Using
    End Sub

End Class

''' <summary>
''' Entry point for CloseAndExitEndsTheProgram: in a process of its own, opens a program's form and
''' clicks its Close and Exit button, which should end the process there.
''' </summary>
Module CloseAndExit
    ''' <summary>
    ''' Reaching the Write and the Return means the click came back, which the test reads as failure
    ''' from both the text and the exit code 3.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim app As New MondrianApp(args(0))
        app.Begin(batch:=False)
        ' Begin does not show EndMsg, so the named form is shown explicitly before its button is
        ' clicked.
        app.Form(args(1)).Show()
        app.Click(args(1), args(2))
        Console.Write("still running")
        Return 3
    End Function
End Module
