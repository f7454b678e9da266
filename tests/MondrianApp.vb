''' <summary>
''' Drives one of the three programs as a user does: through its own forms, which the module
''' holds in its fields, and the result files it writes.
''' </summary>
Public Class MondrianApp
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
    Public ReadOnly Name As String
    Public ReadOnly Version As String
    Public ReadOnly Input As String
    Public ReadOnly Output As String
    Private ReadOnly Asm As Assembly
    Private ReadOnly Modl As Type

    Public Sub New(ByVal program As String)
        Name = program
        Version = program.Substring(program.Length - 2)
        Asm = Assembly.Load(program)
        Modl = Asm.GetType(program & ".MondrianMod1")
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(root, ".ci"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Input = Path.Combine(root, Directory.GetDirectories(root, "*_" & program)(0), "Input")
        Output = Path.Combine(Path.GetTempPath(), program & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Output)
        ' Fresh forms, as the module's field initialisers make them at start.
        For Each f In {"IntfcMain", "Initial", "EndMsg", "Progress", "LRSProgress"}
            SetValue("my" & f, Activator.CreateInstance(Asm.GetType(program & ".frm" & f)))
        Next
    End Sub

    Public Function Value(ByVal field As String) As Object
        Return Modl.GetField(field, Flags).GetValue(Nothing)
    End Function

    Public Sub SetValue(ByVal field As String, ByVal v As Object)
        Modl.GetField(field, Flags).SetValue(Nothing, v)
    End Sub

    ''' <summary>One element of a module array, as Double.</summary>
    Public Function At(ByVal field As String, ParamArray idx() As Integer) As Double
        Return Convert.ToDouble(CType(Value(field), Array).GetValue(idx))
    End Function

    Public Sub SetAt(ByVal field As String, ByVal v As Double, ParamArray idx() As Integer)
        Dim a = CType(Value(field), Array)
        a.SetValue(Convert.ChangeType(v, a.GetType().GetElementType()), idx)
    End Sub

    ''' <summary>Reads the inputs and sets up the first year of the first run, as Finalize and Run do.</summary>
    Public Sub StartRun()
        Begin(batch:=False)
        Click("IntfcMain", "CmdFinalize")
        CallSub("ParaAssign")
        CallSub("RunInit", 1, 1)
        CallSub("YearInit", CShort(1))
    End Sub

    Public Function CallSub(ByVal name As String, ParamArray args() As Object) As Object
        Return Modl.GetMethod(name, Flags).Invoke(Nothing, args)
    End Function

    Public Function Form(ByVal name As String) As Form
        Return CType(Value("my" & name), Form)
    End Function

    Public Function Ctl(ByVal formName As String, ByVal name As String) As Control
        Return Form(formName).Controls.Find(name, True)(0)
    End Function

    Public Sub Click(ByVal formName As String, ByVal name As String)
        CType(Ctl(formName, name), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks a Browse button with the chosen path already on its dialog, and closes the dialog
    ''' as soon as it shows, as a user who confirms the path does.
    ''' </summary>
    Public Sub Browse(ByVal button As String, ByVal dialog As String, ByVal chosen As String)
        Dim main = Form("IntfcMain")
        Dim dlg As Object = main.GetType().GetProperty(dialog, Flags).GetValue(main)
        If TypeOf dlg Is FolderBrowserDialog Then dlg.SelectedPath = chosen Else dlg.FileName = chosen
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If f.Modal Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        Click("IntfcMain", button)
        closer.Stop()
    End Sub

    Public Function InputFile(ByVal kind As String) As String
        Return Path.Combine(Input, kind & "files", "Mondrian-" & kind & "-v" & Version & ".txt")
    End Function

    ''' <summary>Opens the start form, picks single or batch and Begins, with the shipped inputs typed in.</summary>
    Public Sub Begin(ByVal batch As Boolean, Optional ByVal parafile As String = Nothing)
        Form("Initial").Show()
        CType(Ctl("Initial", If(batch, "btnLargeRunSet", "btnSingleRun")), RadioButton).Checked = True
        Ctl("IntfcMain", "txtParafile").Text = If(parafile, InputFile("Para"))
        Ctl("IntfcMain", "txtSeedfile").Text = InputFile("Seed")
        Ctl("IntfcMain", "txtScenariofile").Text = InputFile("Scenario")
        Ctl("IntfcMain", "txtBatchfile").Text = InputFile("Batch")
        Ctl("IntfcMain", "TxtOutputfolder").Text = Output
        Click("Initial", "cmdBegin")
    End Sub

    ''' <summary>Begin, Finalize and Run, optionally with the additional output files.</summary>
    Public Sub RunAll(ByVal batch As Boolean, ByVal details As Boolean, Optional ByVal parafile As String = Nothing)
        Begin(batch, parafile)
        CType(Ctl("IntfcMain", "cbxPrintDetails"), CheckBox).Checked = details
        Click("IntfcMain", "CmdFinalize")
        Click("IntfcMain", "CmdRunBegin")
    End Sub

    Public Function Result(ByVal name As String) As String()
        Return File.ReadAllLines(Path.Combine(Output, "Mondrian" & name & ".txt"))
    End Function

    ''' <summary>The data rows of MondrianResultsBGC.txt, split into columns.</summary>
    Public Function BGCRows() As List(Of String())
        Dim rows As New List(Of String())
        For Each line In Result("ResultsBGC")
            Dim cols = line.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim n As Integer
            If cols.Length > 20 AndAlso Integer.TryParse(cols(0), n) Then rows.Add(cols)
        Next
        Return rows
    End Function

    ''' <summary>A copy of the shipped parameter file with some rows' values changed.</summary>
    Public Function ParaWith(ByVal changes As Dictionary(Of Integer, String)) As String
        Dim lines = File.ReadAllLines(InputFile("Para"))
        For Each c In changes
            Dim cols = lines(c.Key + 1).Split(","c)
            cols(cols.Length - 1) = " " & c.Value
            lines(c.Key + 1) = String.Join(",", cols)
        Next
        Dim p As String = Path.Combine(Output, "para.txt")
        File.WriteAllText(p, String.Join(vbLf, lines))
        Return p
    End Function
End Class
