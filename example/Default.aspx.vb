''' <summary>
''' Code-behind of Default.aspx. The page holds no code of its own and names this class with
''' Inherits; the page's controls are set into the fields of the same IDs.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

    Protected RichTextBox1 As Cydero.Web.RichTextEditor.RichTextBox
    Protected Label1 As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Shows the posted HTML, encoded, so the label displays the markup itself.
    ''' </summary>
    Protected Sub RichTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Label1.Text = Server.HtmlEncode(RichTextBox1.Text)
    End Sub

End Class
