Imports System.IO
Imports System.Web.UI
Imports TelriVan.WebControls.InputMask
Imports Xunit

Public Class MaskHelperTests
    <Fact>
    Public Sub IsNumericOfAStringAcceptsWhatInt32ParseAccepts()
        ' Surrounding spaces and a sign are accepted. Empty, Nothing and "9999999999" are
        ' rejected, since 9999999999 is larger than Int32.MaxValue (2147483647).
        Assert.True(MaskHelper.IsNumeric(" -42 "))
        Assert.False(MaskHelper.IsNumeric("12a"))
        Assert.False(MaskHelper.IsNumeric(""))
        Assert.False(MaskHelper.IsNumeric(CType(Nothing, String)))
        Assert.False(MaskHelper.IsNumeric("9999999999"))
    End Sub

    <Fact>
    Public Sub IsNumericOfACharAcceptsAsciiDigitsOnly()
        Assert.True(MaskHelper.IsNumeric("7"c))
        Assert.False(MaskHelper.IsNumeric("_"c))
        ' &H663 is a code point outside ASCII, and the char overload must reject it.
        Assert.False(MaskHelper.IsNumeric(ChrW(&H663)))
    End Sub

    <Fact>
    Public Sub GetNumericKeepsTheDigitsInOrder()
        ' Underscores and punctuation are dropped and only the digits are kept, in order. A string
        ' with no digits gives "".
        Assert.Equal("12345", MaskHelper.GetNumeric("(123) 45_-____"))
        Assert.Equal("", MaskHelper.GetNumeric("abc"))
    End Sub
End Class

Public Class MaskBoxTests
    ''' <summary>
    ''' Renders the box straight to a string, with no request or hosting page.
    ''' </summary>
    Private Shared Function Render(ByVal box As MaskBox) As String
        Dim writer As New StringWriter
        box.RenderControl(New HtmlTextWriter(writer))
        Return writer.ToString()
    End Function

    <Fact>
    Public Sub MaskFormatPicksItsMaskAndPhoneIsTheDefault()
        Dim box As New MaskBox
        Assert.Equal(MaskFormatType.PhoneNumber, box.MaskFormat)
        Assert.Equal("(___) ___-____", box.Mask)
        ' The masks are listed in the same order as the MaskFormatType values. The loop casts each
        ' index 0 to 9 to the enum, so this list only lines up if the enum numbers its members
        ' from 0 in this order.
        Dim masks As String() = {"(___) ___-____", "___-__-____", "_____-____", "__-_______", "__/__/__",
                                 "__:__", "__/__/____", "__:__:__", "__/__/____ __:__", "___-___-___"}
        For format As Integer = 0 To masks.Length - 1
            box.MaskFormat = CType(format, MaskFormatType)
            Assert.Equal(masks(format), box.Mask)
        Next
    End Sub

    <Fact>
    Public Sub TextIsRenderedIntoTheChosenMask()
        ' The digits of Text are laid into the SSN slots, and the spaces are dropped: "123 45
        ' 6789" renders as "123-45-6789". The mask is emitted as an attribute of its own.
        Dim box As New MaskBox With {.MaskFormat = MaskFormatType.SocialSecurityNumber, .Text = "123 45 6789"}
        Dim html As String = Render(box)
        Assert.Contains("value=""123-45-6789""", html)
        Assert.Contains("mask=""___-__-____""", html)
    End Sub

    <Fact>
    Public Sub TextUnMaskedGivesTheDigitsOfText()
        Assert.Equal("1234567890", New MaskBox With {.Text = "(123) 456-7890"}.TextUnMasked)
        ' A new box with no Text gives an empty unmasked text.
        Assert.Equal("", New MaskBox().TextUnMasked)
    End Sub
End Class
