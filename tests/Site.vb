Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports OpenQA.Selenium.Chrome

''' <summary>
''' The sample site, served by the repository's start script on a port of its own for the page
''' tests, and stopped when they are done.
''' </summary>
Public Class Site
    Implements IDisposable

    Public Const Port As Integer = 8190
    Private ReadOnly server As Process

    Public Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Dim info As New ProcessStartInfo(Path.Combine(root, "start")) With {.UseShellExecute = False}
        info.EnvironmentVariables("PORT") = Port.ToString()
        server = Process.Start(info)
        Dim deadline As DateTime = DateTime.Now.AddMinutes(5)
        Do
            Try
                GetPage("Form2.aspx")
                Exit Do
            Catch ex As WebException When DateTime.Now < deadline And Not server.HasExited
                Thread.Sleep(1000)
            End Try
        Loop
    End Sub

    Private Shared Function Url(ByVal page As String) As String
        Return "http://127.0.0.1:" & Port & "/" & page
    End Function

    Public Function GetPage(ByVal page As String) As String
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Return client.DownloadString(Url(page))
        End Using
    End Function

    ''' <summary>
    ''' Posts a page back as its form does: the hidden fields of the page's last answer, then the
    ''' given name and value pairs.
    ''' </summary>
    Public Function PostBack(ByVal page As String, ByVal html As String, ByVal ParamArray fields() As String) As String
        Dim values As New NameValueCollection
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        Using client As New WebClient
            Return Encoding.UTF8.GetString(client.UploadValues(Url(page), values))
        End Using
    End Function

    Public Function OpenBrowser(ByVal page As String) As ChromeDriver
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking",
                             "--disable-component-update", "--disable-sync", "--no-first-run")
        Dim browser As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
        browser.Navigate().GoToUrl(Url(page))
        Return browser
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' TERM, not Kill: the start script stops nginx and the FastCGI server on TERM.
        Process.Start("kill", "-TERM " & server.Id).WaitForExit()
        server.WaitForExit()
    End Sub
End Class
