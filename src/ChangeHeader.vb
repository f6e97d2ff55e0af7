''' <summary>
''' Dialog for the letterhead that print and the .xlsx/.pdf exports put on every report. The
''' boxes show Kopf1 to Kopf5 each time the dialog opens; Button1 saves them, Button2 cancels.
''' </summary>
Public Class ChangeHeader

    Private Sub ChangeHeader_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            TextBox1.Text = My.Settings.Kopf1
            TextBox2.Text = My.Settings.Kopf2
            TextBox3.Text = My.Settings.Kopf3
            TextBox4.Text = My.Settings.Kopf4
            TextBox5.Text = My.Settings.Kopf5
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        My.Settings.Kopf1 = TextBox1.Text
        My.Settings.Kopf2 = TextBox2.Text
        My.Settings.Kopf3 = TextBox3.Text
        My.Settings.Kopf4 = TextBox4.Text
        My.Settings.Kopf5 = TextBox5.Text
        My.Settings.Save()
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

End Class
