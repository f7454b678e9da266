''' <summary>
''' Collects the run's input file paths and output folder on a form, keeps them in shared variables,
''' and starts the model run. On load, SetIO copies the text box values into the dialogs and shared
''' path variables. SetOutput then derives the result file paths from the output folder. Each browse
''' button replaces one path, and the folder browser also rebuilds the result paths. Finalize reads
''' the inputs, sets print suppression and locks the path controls before it enables Run, which
''' disables itself and calls MondrianMain.
''' </summary>
Public Class frmIntfcMain

    Private Sub IntfcMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The batch-file controls are enabled only for a large run set; SetIO still takes the
        ' batch path from its text box either way.
        If LargeRunSet Then
            txtBatchfile.Enabled = True
            CmdBrowseBfile.Enabled = True
        End If
        SetIO()
    End Sub

    Private Sub CmdBrowsePfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowsePfile.Click
        OpenFileDialog1.ShowDialog()
        parafile = OpenFileDialog1.FileName
        txtParafile.Text = parafile
    End Sub

    Private Sub CmdBrowseSfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowseSfile.Click
        OpenFileDialog2.ShowDialog()
        seedfile = OpenFileDialog2.FileName
        txtSeedfile.Text = seedfile
    End Sub

    Private Sub CmdBrowseCfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowseCfile.Click
        OpenFileDialog4.ShowDialog()
        scenariofile = OpenFileDialog4.FileName
        txtScenariofile.Text = scenariofile
    End Sub

    Private Sub CmdBrowseBfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowseBfile.Click
        OpenFileDialog3.ShowDialog()
        batchfile = OpenFileDialog3.FileName
        txtBatchfile.Text = batchfile
    End Sub

    Private Sub CmdBrowseOfolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowseOfolder.Click
        FolderBrowserDialog1.ShowDialog()
        outputfolder = FolderBrowserDialog1.SelectedPath
        TxtOutputfolder.Text = outputfolder
        ' The result paths are built from outputfolder, so they must be rebuilt whenever the
        ' folder changes; the input browsers need no such step.
        SetOutput()
    End Sub

    Private Sub CmdFinalize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFinalize.Click
        ' ReadInputs runs before the path controls are locked and uses the paths chosen so far.
        ReadInputs()
        ' PrintSuppress is the inverse of the check box, so checking it prints details.
        If cbxPrintDetails.Checked = True Then
            PrintSuppress = False
        Else
            PrintSuppress = True
        End If
        CmdBrowsePfile.Enabled = False
        CmdBrowseSfile.Enabled = False
        CmdBrowseCfile.Enabled = False
        CmdBrowseOfolder.Enabled = False
        GbxSite.Enabled = False
        GbxOutput.Enabled = False
        CmdFinalize.Enabled = False
        CmdRunBegin.Enabled = True
        CmdRunBegin.Focus()
    End Sub

    Private Sub CmdRunBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRunBegin.Click
        ' Disabling the button first keeps this button from starting a second run.
        CmdRunBegin.Enabled = False
        MondrianMain()
    End Sub

    ''' <summary>
    ''' End stops the whole program at once rather than closing the form.
    ''' </summary>
    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
        End
    End Sub

    Private Sub SetIO()
        ' Each dialog is seeded with its text box value so a later browse starts from it, and the
        ' shared variable is then read back from the dialog.
        OpenFileDialog1.FileName = txtParafile.Text
        parafile = OpenFileDialog1.FileName
        OpenFileDialog2.FileName = txtSeedfile.Text
        seedfile = OpenFileDialog2.FileName
        OpenFileDialog3.FileName = txtBatchfile.Text
        batchfile = OpenFileDialog3.FileName
        OpenFileDialog4.FileName = txtScenariofile.Text
        scenariofile = OpenFileDialog4.FileName

        FolderBrowserDialog1.SelectedPath = TxtOutputfolder.Text
        outputfolder = FolderBrowserDialog1.SelectedPath
        SetOutput()
    End Sub

    Private Sub SetOutput()
        ' Each path is the folder, a backslash and a fixed name, so folder C:\out gives
        ' C:\out\MondrianResultsBGC.txt.
        outfile11 = outputfolder & "\MondrianResultsBGC.txt"
#If MONDRIAN43 Then
        ' Mondrian43 writes files 11, 15, 16 and 17 only.
        outfile17 = outputfolder & "\MondrianResultsBrVis.txt"
#Else
        ' Without the MONDRIAN43 symbol, files 12 to 14 are named instead of file 17, while files
        ' 11, 15 and 16 are set in both builds.
        outfile12 = outputfolder & "\MondrianResultsSpp.txt"
        outfile13 = outputfolder & "\MondrianResultsSp1.txt"
        outfile14 = outputfolder & "\MondrianResultsSp1Day.txt"
#End If
        outfile15 = outputfolder & "\MondrianResultsPGR.txt"
        outfile16 = outputfolder & "\MondrianResultsLFASpp.txt"
    End Sub

End Class
