''' <summary>
''' Shows the compare settings kept in My.Settings; OK saves them, Cancel leaves them as they were.
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckBox1.Checked = My.Settings.MaterialsCheck
        NumericUpDown1.Value = CDec(My.Settings.ToleranceCheck)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        My.Settings.MaterialsCheck = CheckBox1.Checked
        My.Settings.ToleranceCheck = CDbl(NumericUpDown1.Value)
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
