''' <summary>
''' Each button leaves its choice in the shared frmCoordination.ElSet, the status filter of the
''' export, and closes.
''' </summary>
Public Class frmShowWhat

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        frmCoordination.ElSet = "All"
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        frmCoordination.ElSet = "Approved-1"
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        frmCoordination.ElSet = "Pending"
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        frmCoordination.ElSet = "Rejected"
        Me.Close()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        frmCoordination.ElSet = "Ignore"
        Me.Close()
    End Sub

End Class
