<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIntfcMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.CmdRunBegin = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GbxSite = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmdBrowseCfile = New System.Windows.Forms.Button()
        Me.txtScenariofile = New System.Windows.Forms.TextBox()
        Me.CmdBrowseBfile = New System.Windows.Forms.Button()
        Me.txtBatchfile = New System.Windows.Forms.TextBox()
        Me.CmdBrowseSfile = New System.Windows.Forms.Button()
        Me.txtSeedfile = New System.Windows.Forms.TextBox()
        Me.CmdBrowsePfile = New System.Windows.Forms.Button()
        Me.txtParafile = New System.Windows.Forms.TextBox()
        Me.GbxOutput = New System.Windows.Forms.GroupBox()
        Me.cbxPrintDetails = New System.Windows.Forms.CheckBox()
        Me.TxtOutputfolder = New System.Windows.Forms.TextBox()
        Me.CmdBrowseOfolder = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.CmdFinalize = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog3 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog4 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GbxSite.SuspendLayout()
        Me.GbxOutput.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdClose
        '
        Me.CmdClose.Location = New System.Drawing.Point(553, 500)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(100, 38)
        Me.CmdClose.TabIndex = 0
        Me.CmdClose.Text = "Close and Exit"
        Me.CmdClose.UseVisualStyleBackColor = True
        '
        'CmdRunBegin
        '
        Me.CmdRunBegin.Enabled = False
        Me.CmdRunBegin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdRunBegin.Location = New System.Drawing.Point(281, 500)
        Me.CmdRunBegin.Name = "CmdRunBegin"
        Me.CmdRunBegin.Size = New System.Drawing.Size(100, 38)
        Me.CmdRunBegin.TabIndex = 1
        Me.CmdRunBegin.Text = "Run"
        Me.CmdRunBegin.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(35, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(493, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Instructions:  Choose input files and the location to print output files.  Then c" & _
    "lick Finalize, and 'Run'.   "
        '
        'GbxSite
        '
        Me.GbxSite.Controls.Add(Me.Label6)
        Me.GbxSite.Controls.Add(Me.Label5)
        Me.GbxSite.Controls.Add(Me.Label4)
        Me.GbxSite.Controls.Add(Me.Label3)
        Me.GbxSite.Controls.Add(Me.CmdBrowseCfile)
        Me.GbxSite.Controls.Add(Me.txtScenariofile)
        Me.GbxSite.Controls.Add(Me.CmdBrowseBfile)
        Me.GbxSite.Controls.Add(Me.txtBatchfile)
        Me.GbxSite.Controls.Add(Me.CmdBrowseSfile)
        Me.GbxSite.Controls.Add(Me.txtSeedfile)
        Me.GbxSite.Controls.Add(Me.CmdBrowsePfile)
        Me.GbxSite.Controls.Add(Me.txtParafile)
        Me.GbxSite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GbxSite.Location = New System.Drawing.Point(38, 92)
        Me.GbxSite.Name = "GbxSite"
        Me.GbxSite.Size = New System.Drawing.Size(593, 265)
        Me.GbxSite.TabIndex = 3
        Me.GbxSite.TabStop = False
        Me.GbxSite.Text = "Select input files"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 189)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(185, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Batch file (for sets of runs only)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 137)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Scenario file"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Seed file"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Parameter file"
        '
        'CmdBrowseCfile
        '
        Me.CmdBrowseCfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowseCfile.Location = New System.Drawing.Point(434, 148)
        Me.CmdBrowseCfile.Name = "CmdBrowseCfile"
        Me.CmdBrowseCfile.Size = New System.Drawing.Size(122, 29)
        Me.CmdBrowseCfile.TabIndex = 8
        Me.CmdBrowseCfile.Text = "Browse / Change"
        Me.CmdBrowseCfile.UseVisualStyleBackColor = True
        '
        'txtScenariofile
        '
        Me.txtScenariofile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScenariofile.Location = New System.Drawing.Point(6, 153)
        Me.txtScenariofile.Name = "txtScenariofile"
        Me.txtScenariofile.Size = New System.Drawing.Size(404, 20)
        Me.txtScenariofile.TabIndex = 7
        Me.txtScenariofile.Text = "C:\Models\Mondrian42\Input\Scenariofiles\Mondrian-Scenario-v42.txt"
        '
        'CmdBrowseBfile
        '
        Me.CmdBrowseBfile.Enabled = False
        Me.CmdBrowseBfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowseBfile.Location = New System.Drawing.Point(434, 200)
        Me.CmdBrowseBfile.Name = "CmdBrowseBfile"
        Me.CmdBrowseBfile.Size = New System.Drawing.Size(122, 29)
        Me.CmdBrowseBfile.TabIndex = 6
        Me.CmdBrowseBfile.Text = "Browse / Change"
        Me.CmdBrowseBfile.UseVisualStyleBackColor = True
        '
        'txtBatchfile
        '
        Me.txtBatchfile.Enabled = False
        Me.txtBatchfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBatchfile.Location = New System.Drawing.Point(6, 205)
        Me.txtBatchfile.Name = "txtBatchfile"
        Me.txtBatchfile.Size = New System.Drawing.Size(404, 20)
        Me.txtBatchfile.TabIndex = 5
        Me.txtBatchfile.Text = "C:\Models\Mondrian42\Input\Batchfiles\Mondrian-Batch-v42.txt"
        '
        'CmdBrowseSfile
        '
        Me.CmdBrowseSfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowseSfile.Location = New System.Drawing.Point(434, 97)
        Me.CmdBrowseSfile.Name = "CmdBrowseSfile"
        Me.CmdBrowseSfile.Size = New System.Drawing.Size(122, 29)
        Me.CmdBrowseSfile.TabIndex = 4
        Me.CmdBrowseSfile.Text = "Browse / Change"
        Me.CmdBrowseSfile.UseVisualStyleBackColor = True
        '
        'txtSeedfile
        '
        Me.txtSeedfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSeedfile.Location = New System.Drawing.Point(6, 102)
        Me.txtSeedfile.Name = "txtSeedfile"
        Me.txtSeedfile.Size = New System.Drawing.Size(404, 20)
        Me.txtSeedfile.TabIndex = 3
        Me.txtSeedfile.Text = "C:\Models\Mondrian42\Input\Seedfiles\Mondrian-Seed-v42.txt"
        '
        'CmdBrowsePfile
        '
        Me.CmdBrowsePfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowsePfile.Location = New System.Drawing.Point(434, 46)
        Me.CmdBrowsePfile.Name = "CmdBrowsePfile"
        Me.CmdBrowsePfile.Size = New System.Drawing.Size(122, 29)
        Me.CmdBrowsePfile.TabIndex = 1
        Me.CmdBrowsePfile.Text = "Browse / Change"
        Me.CmdBrowsePfile.UseVisualStyleBackColor = True
        '
        'txtParafile
        '
        Me.txtParafile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtParafile.Location = New System.Drawing.Point(6, 51)
        Me.txtParafile.Name = "txtParafile"
        Me.txtParafile.Size = New System.Drawing.Size(404, 20)
        Me.txtParafile.TabIndex = 0
        Me.txtParafile.Text = "C:\Models\Mondrian42\Input\Parafiles\Mondrian-Para-v42.txt"
        '
        'GbxOutput
        '
        Me.GbxOutput.Controls.Add(Me.cbxPrintDetails)
        Me.GbxOutput.Controls.Add(Me.TxtOutputfolder)
        Me.GbxOutput.Controls.Add(Me.CmdBrowseOfolder)
        Me.GbxOutput.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GbxOutput.Location = New System.Drawing.Point(38, 346)
        Me.GbxOutput.Name = "GbxOutput"
        Me.GbxOutput.Size = New System.Drawing.Size(587, 87)
        Me.GbxOutput.TabIndex = 4
        Me.GbxOutput.TabStop = False
        Me.GbxOutput.Text = "Select the folder location to print results output files"
        '
        'cbxPrintDetails
        '
        Me.cbxPrintDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPrintDetails.Location = New System.Drawing.Point(6, 58)
        Me.cbxPrintDetails.Name = "cbxPrintDetails"
        Me.cbxPrintDetails.Size = New System.Drawing.Size(575, 17)
        Me.cbxPrintDetails.TabIndex = 3
        Me.cbxPrintDetails.Text = "Include additional output files for detailed model tesing.   (Normally used by the" & _
    " development team only.)  "
        Me.cbxPrintDetails.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cbxPrintDetails.UseVisualStyleBackColor = True
        '
        'TxtOutputfolder
        '
        Me.TxtOutputfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtOutputfolder.Location = New System.Drawing.Point(6, 19)
        Me.TxtOutputfolder.Name = "TxtOutputfolder"
        Me.TxtOutputfolder.Size = New System.Drawing.Size(404, 20)
        Me.TxtOutputfolder.TabIndex = 8
        Me.TxtOutputfolder.Text = "C:\Models\Mondrian42\Output"
        '
        'CmdBrowseOfolder
        '
        Me.CmdBrowseOfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowseOfolder.Location = New System.Drawing.Point(434, 14)
        Me.CmdBrowseOfolder.Name = "CmdBrowseOfolder"
        Me.CmdBrowseOfolder.Size = New System.Drawing.Size(122, 29)
        Me.CmdBrowseOfolder.TabIndex = 7
        Me.CmdBrowseOfolder.Text = "Browse / Change"
        Me.CmdBrowseOfolder.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'CmdFinalize
        '
        Me.CmdFinalize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdFinalize.Location = New System.Drawing.Point(38, 500)
        Me.CmdFinalize.Name = "CmdFinalize"
        Me.CmdFinalize.Size = New System.Drawing.Size(138, 38)
        Me.CmdFinalize.TabIndex = 6
        Me.CmdFinalize.Text = "Finalize all options"
        Me.CmdFinalize.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(685, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog1"
        '
        'OpenFileDialog3
        '
        Me.OpenFileDialog3.FileName = "OpenFileDialog1"
        '
        'OpenFileDialog4
        '
        Me.OpenFileDialog4.FileName = "OpenFileDialog1"
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.SelectedPath = "C:\models\Mondrian40\Output"
        '
        'frmIntfcMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(685, 567)
        Me.Controls.Add(Me.CmdFinalize)
        Me.Controls.Add(Me.GbxOutput)
        Me.Controls.Add(Me.GbxSite)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmdRunBegin)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmIntfcMain"
        Me.Text = "Mondrian Main User Interface"
        Me.GbxSite.ResumeLayout(False)
        Me.GbxSite.PerformLayout()
        Me.GbxOutput.ResumeLayout(False)
        Me.GbxOutput.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdClose As System.Windows.Forms.Button
    Friend WithEvents CmdRunBegin As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GbxSite As System.Windows.Forms.GroupBox
    Friend WithEvents GbxOutput As System.Windows.Forms.GroupBox
    Friend WithEvents CmdBrowsePfile As System.Windows.Forms.Button
    Friend WithEvents txtParafile As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmdFinalize As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents cbxPrintDetails As System.Windows.Forms.CheckBox
    Friend WithEvents txtSeedfile As System.Windows.Forms.TextBox
    Friend WithEvents CmdBrowseSfile As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmdBrowseBfile As System.Windows.Forms.Button
    Friend WithEvents txtBatchfile As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog3 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmdBrowseCfile As System.Windows.Forms.Button
    Friend WithEvents txtScenariofile As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog4 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtOutputfolder As System.Windows.Forms.TextBox
    Friend WithEvents CmdBrowseOfolder As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
