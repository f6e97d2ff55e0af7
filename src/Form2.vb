''' <summary>
''' Dialog for a tool's or a file's description. The caller sets the captions, puts the current
''' text into RichTextBox1 and stores what the box holds once the dialog is saved with Button1.
''' </summary>
Public Class Form2

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
