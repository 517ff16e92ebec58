''' <summary>
''' Checks the RichTextBox control through pages served by ExampleSite and through direct calls on a
''' lone instance. The page tests read rendered markup as text and match it against the scripts,
''' element IDs and toolbar images the control writes. The postback test needs a GET first, because
''' its POST reuses the hidden state fields taken from that response by HiddenValue. The remaining
''' tests build the control without a site and call its post-data interface or its rendering
''' directly.
''' </summary>
Public Class RichTextBoxTests

    <Fact>
    Public Sub ExamplePage_ButtonsCallScriptsTheControlRegisters_AndStartUpWritesFrame()
        Dim html As String = ExampleSite.Request("Default.aspx")
        ' Each toolbar image calls a script function by name; capturing that name lets the loop
        ' check a matching definition exists.
        Dim calls As MatchCollection = Regex.Matches(html, "<img onclick=""(\w+)\(")
        Assert.Equal(11, calls.Count)
        For Each called As Match In calls
            Assert.Contains("function " & called.Groups(1).Value & "(", html)
        Next
        ' The frame cell must come before the start-up call, since the call looks up that cell by
        ' its ID.
        Assert.Matches("id=""RichTextBox1_framecell""[\s\S]*__writeScript\('RichTextBox1'\);", html)
    End Sub

    <Fact>
    Public Sub TwoEditors_EachFindsItsCellTextAndFrameByClientID()
        Dim html As String = ExampleSite.Request("Editor.aspx")
        Assert.Contains("document.getElementById(sender + '_framecell').innerHTML", html)
        Assert.Contains("iDoc.write(document.getElementById(sender + '_text').value)", html)
        For Each id In {"Editor", "RichTextBox1"}
            Assert.Contains("<td id=""" & id & "_framecell""", html)
            Assert.Contains("<input type=""hidden"" name=""" & id & "_text"" id=""" & id & "_text""", html)
            Assert.Contains("__writeScript('" & id & "');", html)
            ' The quotes around the frame ID are HTML-encoded inside the onclick attribute, hence
            ' &#39; rather than a plain quote.
            Assert.Equal(11, Regex.Matches(html, "<img onclick=""\w+\(&#39;" & id & "_frame&#39;").Count)
            Assert.Contains("document.getElementById('" & id & "_text').value = document.getElementById('" & id & "_frame')", html)
        Next
    End Sub

    <Fact>
    Public Sub ExamplePage_PostedHtmlReachesTextChangedAndStaysInEditor()
        Dim html As String = ExampleSite.Request("Default.aspx")
        ' Without the view state and event validation from the first response, the page would
        ' reject the posted form.
        Dim posted As String = ExampleSite.Request("Default.aspx", _
            "__VIEWSTATE=" & HttpUtility.UrlEncode(HiddenValue(html, "__VIEWSTATE")) & _
            "&__EVENTVALIDATION=" & HttpUtility.UrlEncode(HiddenValue(html, "__EVENTVALIDATION")) & _
            "&RichTextBox1_text=" & HttpUtility.UrlEncode("<b>hi</b>") & "&Button1=Submit")
        Assert.Contains("<span id=""Label1"">&lt;b&gt;hi&lt;/b&gt;</span>", posted)
        Assert.Equal("<b>hi</b>", HiddenValue(posted, "RichTextBox1_text"))
    End Sub

    <Fact>
    Public Sub LoadPostData_RaisesTextChangedOnlyWhenHtmlDiffers()
        Dim editor As New RichTextBox() With {.ID = "Editor"}
        Dim raised As Integer = 0
        AddHandler editor.TextChanged, Sub(sender, e) raised += 1
        Dim handler As IPostBackDataHandler = editor
        Dim form As New Specialized.NameValueCollection From {{"Editor_text", "<b>hi</b>"}}
        ' The same form is loaded twice; only the first load differs from the stored Text, so
        ' TextChanged should fire once.
        For Each postback In {1, 2}
            If handler.LoadPostData(editor.UniqueID, form) Then handler.RaisePostDataChangedEvent()
        Next
        Assert.Equal("<b>hi</b>", editor.Text)
        Assert.Equal(1, raised)
    End Sub

    <Fact>
    Public Sub Toolbar_ImagesAreDeclaredAndEmbeddedWebResources()
        Dim page As New Page()
        Dim editor As New RichTextBox()
        page.Controls.Add(editor)
        Dim markup As New StringWriter()
        editor.RenderControl(New HtmlTextWriter(markup))
        Dim assembly As Reflection.Assembly = GetType(RichTextBox).Assembly
        ' Only GIF resources that are both declared and actually embedded count as served.
        Dim served = From declared In assembly.GetCustomAttributes(GetType(WebResourceAttribute), False).Cast(Of WebResourceAttribute)()
                     Where declared.ContentType = "image/gif" AndAlso assembly.GetManifestResourceStream(declared.WebResource) IsNot Nothing
                     Select page.ClientScript.GetWebResourceUrl(GetType(RichTextBox), declared.WebResource)
        Dim sources = From image In Regex.Matches(markup.ToString(), "<img [^>]*src=""([^""]*)""").Cast(Of Match)()
                      Select HttpUtility.HtmlDecode(image.Groups(1).Value)
        Assert.Equal(11, sources.Count())
        Assert.All(sources, Sub(source) Assert.Contains(source, served))
        ' This overload prefixes the name with the namespace of RichTextBox.
        Assert.NotNull(assembly.GetManifestResourceStream(GetType(RichTextBox), "RichTextBox.bmp"))
    End Sub

    Private Shared Function HiddenValue(ByVal html As String, ByVal name As String) As String
        ' The attributes must appear in name, id, value order; with no match this returns an empty
        ' string.
        Return HttpUtility.HtmlDecode(Regex.Match(html, "name=""" & name & """ id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
    End Function

End Class
