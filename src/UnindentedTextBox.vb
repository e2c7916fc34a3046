' Mono writes the page writer's indentation after the line break that opens a multi-line text box, and browsers
' keep those tabs as the box's text. web.config maps asp:TextBox to this class, which renders without indentation.
Public Class UnindentedTextBox
    Inherits TextBox

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim indent = writer.Indent
        writer.Indent = 0
        MyBase.Render(writer)
        writer.Indent = indent
    End Sub
End Class
