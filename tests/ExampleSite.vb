''' <summary>
''' Serves the example site in-process: its Default.aspx and web.config, and an Editor.aspx that
''' puts a second editor, with ID Editor, before the example's. They are copied with the built
''' assemblies into a temporary folder and run by ASP.NET in an application domain of its own.
''' </summary>
Public Class ExampleSite
    Inherits MarshalByRefObject

    Private Shared ReadOnly host As New Lazy(Of ExampleSite)(AddressOf Create)

    ''' <summary>
    ''' GETs the page, or POSTs the url-encoded form to it, and returns the page's markup.
    ''' </summary>
    Public Shared Function Request(ByVal page As String, Optional ByVal form As String = Nothing) As String
        Return host.Value.Process(page, form)
    End Function

    Private Shared Function Create() As ExampleSite
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        Dim site As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(site, "bin"))
        For Each dll In Directory.GetFiles(built, "*.dll")
            File.Copy(dll, Path.Combine(site, "bin", Path.GetFileName(dll)))
        Next
        File.Copy(Path.Combine(built, "web.config"), Path.Combine(site, "web.config"))
        Dim page As String = File.ReadAllText(Path.Combine(built, "Default.aspx"))
        File.WriteAllText(Path.Combine(site, "Default.aspx"), page)
        File.WriteAllText(Path.Combine(site, "Editor.aspx"), page.Replace("<cc1:RichTextBox ID=""RichTextBox1""", "<cc1:RichTextBox ID=""Editor"" runat=""server"" /><cc1:RichTextBox ID=""RichTextBox1"""))
        Return CType(ApplicationHost.CreateApplicationHost(GetType(ExampleSite), "/", site), ExampleSite)
    End Function

    Public Function Process(ByVal page As String, ByVal form As String) As String
        Dim output As New StringWriter()
        Dim worker As New FormRequest(page, form, output)
        HttpRuntime.ProcessRequest(worker)
        worker.Ended.WaitOne(60000)
        Return output.ToString()
    End Function

    Private Class FormRequest
        Inherits SimpleWorkerRequest

        Public ReadOnly Ended As New Threading.ManualResetEvent(False)
        Private ReadOnly body As Byte()

        Public Sub New(ByVal page As String, ByVal form As String, ByVal output As TextWriter)
            MyBase.New(page, "", output)
            If form IsNot Nothing Then body = Text.Encoding.UTF8.GetBytes(form)
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return If(body Is Nothing, "GET", "POST")
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            If body IsNot Nothing AndAlso index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If body IsNot Nothing AndAlso index = HeaderContentLength Then Return body.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub EndOfRequest()
            MyBase.EndOfRequest()
            Ended.Set()
        End Sub
    End Class

End Class
