Imports OpenQA.Selenium
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI
Imports Xunit

<Collection("Site")>
Public Class BrowserTests
    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub MaskBoxFillsItsSlotsAsDigitsAreTyped()
        Using browser As IWebDriver = site.OpenBrowser()
            browser.Navigate().GoToUrl(Site.Url("Form2.aspx"))
            Dim box As IWebElement = browser.FindElement(By.Id("MaskBox1"))
            Dim typing As New Actions(browser)
            typing.SendKeys(Keys.Tab).Perform()
            Assert.Equal("(___) ___-____", box.GetDomProperty("value"))
            typing.SendKeys(Keys.Tab).Perform()
            Assert.Equal("", box.GetDomProperty("value"))
            typing.KeyDown(Keys.Shift).SendKeys(Keys.Tab).KeyUp(Keys.Shift).SendKeys("212x555").Perform()
            Assert.Equal("(212) 555-____", box.GetDomProperty("value"))
            typing.SendKeys(Keys.Backspace).Perform()
            Assert.Equal("(212) 55_-____", box.GetDomProperty("value"))
            browser.FindElement(By.Id("Button1")).Click()
            Assert.Contains("Text: (212) 55_-____" & vbLf & "Text Un-Masked: 21255", browser.FindElement(By.Id("Label1")).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonMakerSwitchesFacesAndPostsBackOnRelease()
        Using browser As IWebDriver = site.OpenBrowser()
            browser.Navigate().GoToUrl(Site.Url("ButtonSample.aspx"))
            Dim button As IWebElement = browser.FindElement(By.Id("ButtonMaker1"))
            Dim faces As Func(Of Object) = Function() CType(browser, IJavaScriptExecutor).ExecuteScript(
                "return Array.prototype.map.call(arguments[0].children, function(f){return f.style.display}).join()", button)
            Dim mouse As New Actions(browser)
            ' A second step over the button, as a hand makes, so that the face now on top is under the
            ' pointer when it leaves.
            mouse.MoveToElement(button).MoveByOffset(1, 1).Perform()
            Assert.Equal("inline,none,none", faces())
            mouse.MoveByOffset(0, 100).Perform()
            Assert.Equal("none,inline,none", faces())
            mouse.MoveToElement(button).ClickAndHold().Perform()
            Assert.Equal("none,none,inline", faces())
            mouse.Release().Perform()
            Dim wait As New WebDriverWait(browser, TimeSpan.FromSeconds(30))
            wait.Until(Function(b) b.FindElement(By.Id("Label1")).Text = "Clicks: 1")
        End Using
    End Sub
End Class
