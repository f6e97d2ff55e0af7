''' <summary>
''' A RichTextBox whose background is transparent, so the form's background shows behind the
''' white text of the tool and file descriptions.
''' </summary>
Public Class TransparentRichTextBox
    Inherits RichTextBox

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub

End Class
