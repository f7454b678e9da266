Public Class frmInitial

    ''' <summary>
    ''' Serves both Begin buttons; with neither option checked, LargeRunSet keeps its earlier value.
    ''' </summary>
    Private Sub cmdBegin_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdBegin.Click, cmdBeginSingle.Click
        ' Set variable LargeRunSet to tell Mondrian module what type of model run is about to start (single vs. batch) run

        If btnSingleRun.Checked Then
            LargeRunSet = False
        ElseIf btnLargeRunSet.Checked Then
            LargeRunSet = True
        End If

        ' Hidden rather than closed, so this form is not disposed.
        Hide()
        myIntfcMain.Show()
    End Sub

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles CmdCancel.Click
        Close()
    End Sub

End Class
