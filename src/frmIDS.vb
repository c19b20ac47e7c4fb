''' <summary>
''' Small dialog in which each of four buttons stores one choice string in frmCoordination.RunIDS
''' and then closes the form. After the dialog closes, RunIDS holds the value of the button that was
''' clicked.
''' </summary>
Public Class frmIDS

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        frmCoordination.RunIDS = "All"
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        frmCoordination.RunIDS = "All + Approve"
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        frmCoordination.RunIDS = "Cancel"
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        frmCoordination.RunIDS = "Pending"
        Me.Close()
    End Sub

End Class
