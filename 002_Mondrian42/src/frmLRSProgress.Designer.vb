<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLRSProgress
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
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblUpdate = New System.Windows.Forms.Label
        Me.lblUpdate2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 21)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(441, 29)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 0
        '
        'lblUpdate
        '
        Me.lblUpdate.Location = New System.Drawing.Point(12, 69)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(425, 44)
        Me.lblUpdate.TabIndex = 1
        Me.lblUpdate.Text = "Mondrian is doing a batch set of model runs.   The progress bar above shows curre" & _
            "nt progress.  (Note: does not always update properly in the .exe version of Mondr" & _
            "ian.)  "
        '
        'lblUpdate2
        '
        Me.lblUpdate2.Location = New System.Drawing.Point(12, 122)
        Me.lblUpdate2.Name = "lblUpdate2"
        Me.lblUpdate2.Size = New System.Drawing.Size(402, 34)
        Me.lblUpdate2.TabIndex = 2
        Me.lblUpdate2.Text = "Mondrian is currently on run number: 0 out of 0"
        '
        'frmLRSProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 180)
        Me.Controls.Add(Me.lblUpdate2)
        Me.Controls.Add(Me.lblUpdate)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Name = "frmLRSProgress"
        Me.Text = "Mondrian"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents lblUpdate2 As System.Windows.Forms.Label
End Class
