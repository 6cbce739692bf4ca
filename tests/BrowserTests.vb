Imports OpenQA.Selenium
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI
Imports Xunit

Partial Public Class PageTests
    ''' <summary>Waits until the page that a postback loads holds the given markup.</summary>
    Private Shared Sub WaitFor(ByVal browser As IWebDriver, ByVal markup As String)
        ' The wait polls the page source until the markup shows up. If it has not shown up after
        ' 30 seconds, WebDriverWait throws a timeout exception and the test fails.
        Dim wait As New WebDriverWait(browser, TimeSpan.FromSeconds(30))
        wait.Until(Function(b) b.PageSource.Contains(markup))
    End Sub

    <Fact>
    Public Sub MaskBoxFillsItsSlotsAsDigitsAreTyped()
        Using browser As IWebDriver = site.OpenBrowser("Form2.aspx")
            Dim box As IWebElement = browser.FindElement(By.Id("MaskBox1"))
            Dim typing As New Actions(browser)
            ' The first Tab moves focus into the box, and the test expects the empty mask to
            ' appear. The second Tab leaves the box with no digits typed, and the test expects the
            ' value to be cleared again.
            typing.SendKeys(Keys.Tab).Perform()
            Assert.Equal("(___) ___-____", box.GetDomProperty("value"))
            typing.SendKeys(Keys.Tab).Perform()
            Assert.Equal("", box.GetDomProperty("value"))
            ' Shift+Tab brings focus back to the box. Each digit fills the next underscore slot,
            ' and the "x" is expected to be dropped, so "212x555" gives "(212) 555-____".
            typing.KeyDown(Keys.Shift).SendKeys(Keys.Tab).KeyUp(Keys.Shift).SendKeys("212x555").Perform()
            Assert.Equal("(212) 555-____", box.GetDomProperty("value"))
            ' Backspace puts an underscore back in the last filled slot, which turns "555" into
            ' "55_".
            typing.SendKeys(Keys.Backspace).Perform()
            Assert.Equal("(212) 55_-____", box.GetDomProperty("value"))
            browser.FindElement(By.Id("Button1")).Click()
            WaitFor(browser, "<br>Text: (212) 55_-____<br>Text Un-Masked: 21255</span>")
        End Using
    End Sub

    <Fact>
    Public Sub ButtonMakerSwitchesFacesAndPostsBackOnRelease()
        Using browser As IWebDriver = site.OpenBrowser("ButtonSample.aspx")
            Dim button As IWebElement = browser.FindElement(By.Id("ButtonMaker1"))
            ' The script reads style.display of each child of the button in document order and
            ' joins the values with commas. So "inline,none,none" means only the first face is
            ' shown.
            Dim faces As Func(Of Object) = Function() CType(browser, IJavaScriptExecutor).ExecuteScript(
                "return Array.prototype.map.call(arguments[0].children, function(f){return f.style.display}).join()", button)
            Dim mouse As New Actions(browser)
            ' A second step over the button, as a hand makes, so that the face now on top is under the
            ' pointer when it leaves.
            mouse.MoveToElement(button).MoveByOffset(1, 1).Perform()
            Assert.Equal("inline,none,none", faces())
            ' Moving the pointer 100 pixels down takes it off the button, and the test expects the
            ' second face to show.
            mouse.MoveByOffset(0, 100).Perform()
            Assert.Equal("none,inline,none", faces())
            mouse.MoveToElement(button).ClickAndHold().Perform()
            Assert.Equal("none,none,inline", faces())
            mouse.Release().Perform()
            WaitFor(browser, "<span id=""Label1"">Clicks: 1</span>")
            ' The button is found again because the postback loaded a new page, so the old element
            ' reference would be stale.
            mouse.MoveToElement(browser.FindElement(By.Id("ButtonMaker1"))).Click().Perform()
            WaitFor(browser, "<span id=""Label1"">Clicks: 2</span>")
        End Using
    End Sub
End Class
