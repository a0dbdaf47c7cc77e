''' <summary>
''' Serves the checkout's web applications with the hosting command on a port of their own while
''' the tests request the pages as a browser does.
''' </summary>
Public Class HostingFixture
    Implements IDisposable

    Public Const Address As String = "http://127.0.0.1:8090/"

    Private ReadOnly server As Process

    Public Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
        server = Process.Start("bash", """" & root & "/hosting/serve"" 8090")
        ' nginx answers with an error until the ASP.NET server behind it is up.
        For attempt As Integer = 1 To 120
            Try
                Call New WebClient().DownloadString(Address & "002/WebForm1.aspx")
                Exit For
            Catch ex As WebException When attempt < 120
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", server.Id.ToString()).WaitForExit()
    End Sub

End Class

Public Class WebPagesTests
    Implements IClassFixture(Of HostingFixture)

    <Fact>
    Public Sub SimplestClientPageShowsTheControlInItsColour()
        Dim page As String = New WebClient().DownloadString(HostingFixture.Address & "002/WebForm1.aspx")
        Assert.Contains("<span style=""color:Red;"">Hello from the control</span>", page)
    End Sub

    <Fact>
    Public Sub ClickOnATableCellNamesItInTheLabel()
        Dim browser As New WebClient()
        Dim url As String = HostingFixture.Address & "006/WebForm1.aspx"
        Dim page As String = browser.DownloadString(url)
        Assert.Contains("<span id=""Label1"">Click a cell of the table</span>", page)

        ' What the cell's onclick posts: the page's view state and the control's event.
        Dim form As New NameValueCollection()
        form("__VIEWSTATE") = Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
        form("__EVENTTARGET") = "WebCustomControl11"
        form("__EVENTARGUMENT") = Regex.Match(page, "__doPostBack\(&#39;WebCustomControl11&#39;,&#39;(2,3)&#39;\)").Groups(1).Value
        page = Text.Encoding.UTF8.GetString(browser.UploadValues(url, form))
        Assert.Contains("<span id=""Label1"">User clicked table cell, row 2, column 3</span>", page)
    End Sub

End Class
