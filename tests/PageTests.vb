Imports System.Text.RegularExpressions
Imports Xunit

Partial Public Class PageTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' IClassFixture makes xUnit build one Site for the whole class and pass it to each test, so
    ''' the server is started only once.
    ''' </summary>
    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
    End Sub

    Private Function PostNumber(ByVal number As String) As String
        ' Each post starts from a freshly fetched page, so its hidden fields are current.
        ' "Button1" is sent with the value "Button" so that the post counts as a click of that
        ' button.
        Return site.PostBack("Form2.aspx", site.GetPage("Form2.aspx"), "MaskBox1", number, "Button1", "Button")
    End Function

    Private Shared Function BoxValue(ByVal html As String) As String
        ' The value attribute is optional in the pattern. A box rendered without a value leaves
        ' group 2 unmatched, and its Value is then "".
        Return Regex.Match(html, "<input type=""text""( value=""([^""]*)"")? name=""MaskBox1""").Groups(2).Value
    End Function

    <Fact>
    Public Sub Button1ShowsTheMaskAndTheTextMaskedAndUnmasked()
        Dim html As String = PostNumber("(212) 555-1234")
        Assert.Contains("<span id=""Label1"">Mask Format: PhoneNumber<br>Mask: (___) ___-____<br>Text: (212) 555-1234<br>Text Un-Masked: 2125551234</span>", html)
        Assert.Equal("(212) 555-1234", BoxValue(html))
        Assert.Contains("mask=""(___) ___-____"" OnKeyDown=""javascript:EE_KeyDown(this);"" OnKeyPress=""javascript:EE_KeyPress(this);"" OnClick=""javascript:EE_OnClick(this);"" OnFocus=""javascript:EE_GotFocus(this);"" OnBlur=""javascript:EE_LostFocus(this);""", html)
        ' The EE_ script block must be emitted exactly once per page.
        Assert.Single(Regex.Matches(html, "function EE_KeyPress"))
    End Sub

    <Fact>
    Public Sub AnEmptyBoxStaysEmpty()
        Dim html As String = PostNumber("")
        Assert.Contains("<br>Text: <br>Text Un-Masked: </span>", html)
        Assert.Equal("", BoxValue(html))
    End Sub

    <Fact>
    Public Sub PartialAndOverlongNumbersAreFittedIntoTheMask()
        Assert.Equal("(123) 45_-____", BoxValue(PostNumber("123-45")))
        ' "123-45" fills only the first five slots. In "212555123499", the digits after the tenth
        ' slot are expected to be dropped.
        Assert.Equal("(212) 555-1234", BoxValue(PostNumber("212555123499")))
    End Sub

    <Fact>
    Public Sub RendersABorderedDivWithThreeFacesInZOrder()
        Dim html As String = site.GetPage("ButtonSample.aspx")
        Assert.Contains("<DIV id=""ButtonMaker1"" IsParent=""True"" onmouseup=""bMouseDown=false;ButtonHover(true,this);__doPostBack('ButtonMaker1','')""Style=""CURSOR: Pointer; BORDER-RIGHT: #000000 1px solid; BORDER-TOP: #000000 1px solid; BORDER-LEFT: #000000 1px solid; WIDTH: 65px; BORDER-BOTTOM: #000000 1px solid; POSITION: relative; HEIGHT: 28px;""", html)
        Dim faces As MatchCollection = Regex.Matches(html, "FONT-FAMILY: Verdana, Arial, Helvetica; TOP: 0px; Z-INDEX: (\d+); LEFT: 0px; WIDTH: 63px; HEIGHT: 26px; ""><tr><td align=""center"" valign=""center"">Click me</td>")
        ' In document order the three faces carry z-indexes 100, 103 and 101, so the second face
        ' is on top when the page loads.
        Assert.Equal({"100", "103", "101"}, faces.Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        Assert.Single(Regex.Matches(html, "function ButtonHoverOff"))
    End Sub

    <Fact>
    Public Sub EachPostBackToTheButtonRaisesClick()
        ' The first post sends __EVENTTARGET the way __doPostBack does. The second post reuses the
        ' hidden fields from the first answer, so the count is expected to go from 1 to 2.
        Dim html As String = site.PostBack("ButtonSample.aspx", site.GetPage("ButtonSample.aspx"), "__EVENTTARGET", "ButtonMaker1")
        Assert.Contains("<span id=""Label1"">Clicks: 1</span>", html)
        html = site.PostBack("ButtonSample.aspx", html, "__EVENTTARGET", "ButtonMaker1")
        Assert.Contains("<span id=""Label1"">Clicks: 2</span>", html)
    End Sub
End Class
