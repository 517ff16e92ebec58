<%@ Page Inherits="Example._Default" ValidateRequest="false" %>
<%@ Register Assembly="CyderoWebRichTextEditor" Namespace="Cydero.Web.RichTextEditor" TagPrefix="cc1" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>RichTextBox example</title></head>
<body>
  <form id="form1" runat="server">
    <cc1:RichTextBox ID="RichTextBox1" runat="server" OnTextChanged="RichTextBox1_TextChanged"></cc1:RichTextBox>
    <asp:Button ID="Button1" runat="server" Text="Submit" />
    <p><asp:Label ID="Label1" runat="server"></asp:Label></p>
  </form>
</body>
</html>
