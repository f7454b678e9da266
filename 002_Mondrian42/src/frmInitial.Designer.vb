<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInitial
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdBegin As System.Windows.Forms.Button
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnSingleRun As System.Windows.Forms.RadioButton
    Friend WithEvents btnLargeRunSet As System.Windows.Forms.RadioButton
    Public WithEvents cmdBeginSingle As System.Windows.Forms.Button
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'DO NOT modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInitial))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSingleRun = New System.Windows.Forms.RadioButton()
        Me.btnLargeRunSet = New System.Windows.Forms.RadioButton()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.cmdBegin = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdBeginSingle = New System.Windows.Forms.Button()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSingleRun
        '
        Me.btnSingleRun.AutoSize = True
        Me.btnSingleRun.Checked = True
        Me.btnSingleRun.Location = New System.Drawing.Point(17, 25)
        Me.btnSingleRun.Name = "btnSingleRun"
        Me.btnSingleRun.Size = New System.Drawing.Size(104, 18)
        Me.btnSingleRun.TabIndex = 0
        Me.btnSingleRun.TabStop = True
        Me.btnSingleRun.Text = "Single model run"
        Me.ToolTip1.SetToolTip(Me.btnSingleRun, "Single run or small set of identical, stochastic runs")
        Me.btnSingleRun.UseVisualStyleBackColor = True
        '
        'btnLargeRunSet
        '
        Me.btnLargeRunSet.AutoSize = True
        Me.btnLargeRunSet.Location = New System.Drawing.Point(17, 63)
        Me.btnLargeRunSet.Name = "btnLargeRunSet"
        Me.btnLargeRunSet.Size = New System.Drawing.Size(140, 18)
        Me.btnLargeRunSet.TabIndex = 1
        Me.btnLargeRunSet.Text = "Batch set of model runs"
        Me.ToolTip1.SetToolTip(Me.btnLargeRunSet, "Before doing a large set of runs, details need to be specified in sub LargeSetInit" & _
                ", in Mondrian model code")
        Me.btnLargeRunSet.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(456, 271)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(105, 33)
        Me.CmdCancel.TabIndex = 3
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'cmdBegin
        '
        Me.cmdBegin.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBegin.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBegin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBegin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBegin.Location = New System.Drawing.Point(456, 186)
        Me.cmdBegin.Name = "cmdBegin"
        Me.cmdBegin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBegin.Size = New System.Drawing.Size(105, 33)
        Me.cmdBegin.TabIndex = 1
        Me.cmdBegin.Text = "Begin "
        Me.cmdBegin.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(48, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(504, 72)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Mondrian:  Modes Of Nonlinear Dynamics in Resource Interactions And Nutrient cycl" & _
            "ing"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(591, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(200, 160)
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(591, 160)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(200, 168)
        Me.PictureBox3.TabIndex = 8
        Me.PictureBox3.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnLargeRunSet)
        Me.Panel1.Controls.Add(Me.btnSingleRun)
        Me.Panel1.Location = New System.Drawing.Point(25, 160)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(389, 108)
        Me.Panel1.TabIndex = 9
        '
        'cmdBeginSingle
        '
        Me.cmdBeginSingle.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBeginSingle.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBeginSingle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBeginSingle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBeginSingle.Location = New System.Drawing.Point(466, 160)
        Me.cmdBeginSingle.Name = "cmdBeginSingle"
        Me.cmdBeginSingle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBeginSingle.Size = New System.Drawing.Size(105, 33)
        Me.cmdBeginSingle.TabIndex = 1
        Me.cmdBeginSingle.Text = "Begin "
        Me.cmdBeginSingle.UseVisualStyleBackColor = False
        '
        'frmInitial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(791, 326)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.cmdBegin)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(375, 390)
        Me.Name = "frmInitial"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Welcome to the Mondrian Model"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
