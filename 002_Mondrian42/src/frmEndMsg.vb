''' <summary>
''' When cmdClose is clicked, the End statement stops the whole application immediately instead of
''' closing only this object.
''' </summary>
Public Class frmEndMsg

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        End
    End Sub

End Class
