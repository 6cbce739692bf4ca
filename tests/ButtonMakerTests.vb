Imports System.IO
Imports System.Web.UI
Imports Xunit

Public Class ButtonMakerTests
    <Fact>
    Public Sub SmallSizesFallBackAndEmptyTextIsANonBreakingSpace()
        Dim page As New Page
        ' A width of 3 and a height of 0 are expected to fall back to 60 by 25 pixels. The inner
        ' face is 2 pixels smaller each way (58 by 23), and the empty text renders as &nbsp;.
        Dim button As New ButtonMaker.ButtonMaker With {.ID = "b", .Width = 3, .Height = 0, .Text = ""}
        page.Controls.Add(button)
        Dim writer As New StringWriter
        button.RenderControl(New HtmlTextWriter(writer))
        Dim html As String = writer.ToString()
        Assert.Contains("WIDTH: 60px;", html)
        Assert.Contains("HEIGHT: 25px;", html)
        Assert.Contains("WIDTH: 58px; HEIGHT: 23px;", html)
        Assert.Contains(">&nbsp;</td>", html)
    End Sub
End Class
