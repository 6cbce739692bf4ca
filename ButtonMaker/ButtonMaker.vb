' Renders a server control as a relatively positioned DIV holding three stacked tables (hover,
' normal, pressed) whose visibility is switched by client script, and raises a server-side Click
' when the DIV's mouseup starts a postback. All settings live in ViewState through the properties,
' with defaults set in the constructor. At render time the three style strings are stripped of any
' position and size entries and then get new ones computed from Width, Height and Border.
' OnPreRender registers the script block, and Render emits handlers that call those script
' functions, so function names and the child order of the tables must stay in step between the
' two.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Text
Imports System.Web.UI

Public Class ButtonMaker
    Inherits System.Web.UI.Control
    Implements IPostBackEventHandler

    Public Delegate Sub EventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <Description("Raised when the button is clicked."), _
    Category("Action")> _
    Public Event Click As EventHandler

	Private Shared ReadOnly EventClick As New Object()

	''' <summary>
	''' The sender argument is ignored, so handlers always receive this control as sender.
	''' </summary>
	Protected Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
		RaiseEvent Click(Me, e)
    End Sub 'OnClick

    ''' <summary>
    ''' Reached through the reference from GetPostBackEventReference that Render puts in the DIV's
    ''' onmouseup; the argument is always empty there and is not used.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        OnClick(Me, EventArgs.Empty)
    End Sub 'RaisePostBackEvent


    <Description("The value of the button.  HTML may be entered"), _
    Category("Appearance")> _
    Public Property Text() As String
        Get
            ' Returns Nothing if the value was never set; the constructor sets "Button", and
            ' Render falls back to a non-breaking space for Nothing or empty.
            Return CType(ViewState("Text"), String)
        End Get
        Set(ByVal value As String)
            ViewState("Text") = value
        End Set
    End Property

    <Category("Appearance"), _
    Description("The thickness of the button border.")> _
    Public Property Border() As Integer
        Get
            ' A missing ViewState entry converts to 0 here. Render subtracts twice this value from
            ' each inner table's width and height.
            Return CType(ViewState("Border"), Integer)
        End Get
        Set(ByVal value As Integer)
            ViewState("Border") = value
        End Set
    End Property

    <Description("The color of the button border."), _
    Category("Appearance")> _
    Public Property BorderColor() As System.Drawing.Color
        Get
            Return CType(ViewState("BorderColor"), System.Drawing.Color)
        End Get
        Set(ByVal value As System.Drawing.Color)
            ViewState("BorderColor") = value
        End Set

    End Property

    <Category("Appearance"), _
    Description("The CSS style for how the button should appear when the mouse is hovering over it.")> _
    Public Property StyleHover() As String
        Get
            ' Render rewrites this value in ViewState on each call: it strips the position and
            ' size entries and then appends fresh ones.
            Return CType(ViewState("StyleHover"), String)
        End Get
        Set(ByVal value As String)
            ViewState("StyleHover") = value
        End Set
    End Property

    <Description("The CSS style for how the button should appear normally."), _
    Category("Appearance"), _
    Bindable(True)> _
    Public Property StyleNormal() As String
        Get
            Return CType(ViewState("StyleNormal"), String)
        End Get
        Set(ByVal value As String)
            ViewState("StyleNormal") = value
        End Set
    End Property

    <Category("Appearance"), _
    Description("The CSS style for how the button should appear when the mouse has depressed it."), _
    Bindable(True)> _
    Public Property StyleDown() As String
        Get
            Return CType(ViewState("StyleDown"), String)
        End Get
        Set(ByVal value As String)
            ViewState("StyleDown") = value
        End Set
    End Property


    ''' <summary>
    ''' Used as the outer DIV width in pixels. Render replaces values of 3 or less with 60.
    ''' </summary>
    <Description("The width of the control.  Must be an integer value."), _
    Category("Layout"), _
    Bindable(True)> _
    Public Property Width() As Integer
        Get
            Return CType(ViewState("Width"), Integer)
        End Get
        Set(ByVal value As Integer)
            ViewState("Width") = value
        End Set
    End Property

    <Category("Layout"), _
    Description("The height of the control.  Must be an integer value."), _
    Bindable(True)> _
    Public Property Height() As Integer
        Get
            ' Render replaces values of 3 or less with 25.
            Return CType(ViewState("Height"), Integer)
        End Get
        Set(ByVal value As Integer)
            ViewState("Height") = value
        End Set

    End Property

    Sub New()
        Width = 65
        Border = 1
        Height = 28
        Text = "Button"
        BorderColor = Drawing.Color.Black

        ' POSITION: absolute on all three styles stacks the tables at the DIV's top-left. The
        ' light top and left borders with gray bottom and right borders give a raised look, and
        ' StyleDown swaps them to look pressed.
        StyleNormal = "BACKGROUND-COLOR: rgb(212,208,200); " & _
        "BORDER-BOTTOM: rgb(128,128,128) 2px solid; " & _
        "POSITION: absolute; BORDER-LEFT: white 2px solid; " & _
        "BORDER-RIGHT: rgb(128,128,128) 2px solid; " & _
        "BORDER-TOP: white 2px solid; FONT-SIZE: 11px; " & _
        "FONT-FAMILY: Verdana, Arial, Helvetica;"

        StyleHover = "BACKGROUND-COLOR: rgb(200,194,183); " & _
        "BORDER-BOTTOM: rgb(128,128,128) 2px solid; " & _
        "POSITION: absolute; BORDER-LEFT: white 2px solid; " & _
        "BORDER-TOP: white 2px solid; " & _
        "BORDER-RIGHT: rgb(128,128,128) 2px solid; " & _
        "FONT-SIZE: 11px; FONT-FAMILY: Verdana, Arial, Helvetica;"

        StyleDown = "BACKGROUND-COLOR: rgb(212,208,200); " & _
        "BORDER-BOTTOM: white 2px solid; " & _
        "POSITION: absolute; BORDER-RIGHT: white 2px solid; " & _
        "BORDER-TOP: rgb(128,128,128) 2px solid; " & _
        "BORDER-LEFT: rgb(128,128,128) 2px solid; " & _
        "FONT-SIZE: 11px; FONT-FAMILY: Verdana, Arial, Helvetica;"

    End Sub

    ''' <summary>
    ''' Splits each style on ";" and drops entries whose trimmed, lowercased text starts with top,
    ''' left, width, height or z-index. The kept entries are joined back with ";". Entries such as
    ''' "BORDER-TOP: white 2px solid" start with "border" and survive, while " TOP: 0px" is dropped.
    ''' This keeps repeated renders from piling up duplicate entries from the appends in Render.
    ''' </summary>
    Private Sub RemoveStyleDefs()
        Dim kept As String = ""
        Dim entry As String

        For Each entry In Split(StyleHover, ";")
            ' The test is a prefix match on the trimmed text, but the kept entry keeps its
            ' original spacing. An empty piece after a trailing ";" passes the test, so the
            ' rejoined string ends with ";".
            If Left(entry.Trim.ToLower, 3) <> "top" And Left(entry.Trim.ToLower, 4) <> "left" And Left(entry.Trim.ToLower, 5) <> "width" And Left(entry.Trim.ToLower, 6) <> "height" And Left(entry.Trim.ToLower, 7) <> "z-index" Then
                If kept.Length > 0 Then
                    kept &= ";" & entry
                Else
                    kept = entry
                End If
            End If
        Next
        StyleHover = kept

        kept = ""
        For Each entry In Split(StyleNormal, ";")
            If Left(entry.Trim.ToLower, 3) <> "top" And Left(entry.Trim.ToLower, 4) <> "left" And Left(entry.Trim.ToLower, 5) <> "width" And Left(entry.Trim.ToLower, 6) <> "height" And Left(entry.Trim.ToLower, 7) <> "z-index" Then
                If kept.Length > 0 Then
                    kept &= ";" & entry
                Else
                    kept = entry
                End If
            End If
        Next
        StyleNormal = kept
        kept = ""
        For Each entry In Split(StyleDown, ";")
            If Left(entry.Trim.ToLower, 3) <> "top" And Left(entry.Trim.ToLower, 4) <> "left" And Left(entry.Trim.ToLower, 5) <> "width" And Left(entry.Trim.ToLower, 6) <> "height" And Left(entry.Trim.ToLower, 7) <> "z-index" Then
                If kept.Length > 0 Then
                    kept &= ";" & entry
                Else
                    kept = entry
                End If
            End If
        Next
        StyleDown = kept

    End Sub

    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        Dim w As Int32
        Dim h As Int32

        ' With the defaults (Width 65, Height 28, Border 1), each inner table is 63px wide and
        ' 26px high, so it fits inside the bordered DIV.
        If Width <= 3 Then w = 60 Else w = Width 'Protection from weird settings in studio
        If Height <= 3 Then h = 25 Else h = Height

        Dim strtxt As String
        ' An empty cell would collapse, so a non-breaking space stands in. Non-empty text is
        ' written as-is, so any HTML in it renders as markup.
        If Not Text Is Nothing Then
            If Text.Length > 0 Then
                strtxt = Text
            Else : strtxt = "&nbsp;"
            End If
        Else : strtxt = "&nbsp;"
        End If
        If Not Page Is Nothing Then
            ' Throws unless the control sits inside a server-side form. The postback reference
            ' written below needs that form.
            Page.VerifyRenderingInServerForm(Me)
        End If

        ' Must run before the appends below. Otherwise the stored styles would collect another set
        ' of TOP/LEFT/WIDTH/HEIGHT entries on each render.
        RemoveStyleDefs()

        ' None of the tables is hidden at first, so z-index decides what shows before any script
        ' runs: normal (103) is above pressed (101) and hover (100).
        StyleHover &= " TOP: 0px; Z-INDEX: 100; LEFT: 0px; WIDTH: " & (w - 2 * Border) & "px; HEIGHT: " & (h - 2 * Border) & "px; "
        StyleNormal &= " TOP: 0px; Z-INDEX: 103; LEFT: 0px; WIDTH: " & (w - 2 * Border) & "px; HEIGHT: " & (h - 2 * Border) & "px; "
        StyleDown &= " TOP: 0px; Z-INDEX: 101; LEFT: 0px; WIDTH: " & (w - 2 * Border) & "px; HEIGHT: " & (h - 2 * Border) & "px; "

        ' IsParent="True" tells ButtonHover to use this element's own children. On mouseup the
        ' script clears the pressed flag, shows the hover table, then runs the postback.
        output.Write("<DIV id=""" & ClientID & """ IsParent=""True"" onmouseup=""bMouseDown=false;ButtonHover(true,this);" & Page.GetPostBackEventReference(Me, "") & """")
        ' Hex of ToArgb gives AARRGGBB, and Right keeps the last six digits as RRGGBB. For
        ' example, Black (FF000000) gives "000000".
        output.Write("Style=""CURSOR: Pointer; BORDER-RIGHT: #" & Right(Hex(BorderColor.ToArgb), 6) & " " & Border & "px solid; BORDER-TOP: #" & _
        Right(Hex(BorderColor.ToArgb), 6) & " " & Border & "px solid; BORDER-LEFT: #" & Right(Hex(BorderColor.ToArgb), 6) & " " & Border & "px solid; WIDTH: " & w & "px; BORDER-BOTTOM: " & _
        "#" & Right(Hex(BorderColor.ToArgb), 6) & " " & Border & "px solid; POSITION: relative; HEIGHT: " & h & "px;""")
        output.Write("ms_positioning=""GridLayout"">")

        ' The tables must stay in the order hover, normal, pressed, because the script picks them
        ' as children[0], [1] and [2] of the DIV.
        output.Write("<table IsParent=""False"" onmousedown=""ButtonDown(this);"" onmouseout=""ButtonHoverOff(this);""")
        output.Write("onmousemove=""ButtonHover(true,this);"" cellpadding=""0"" cellspacing=""0"" style=""" & StyleHover & """>")
        output.Write("<tr>")
        output.Write("<td align=""center"" valign=""center"">" & strtxt & "</td>")
        output.Write("</tr>")
        output.Write("</table>")
        ' Moving over the normal table shows the hover table, and pressing shows the pressed one.
        output.Write("<table IsParent=""False"" onmousemove=""ButtonHover(true,this);"" onmousedown=""ButtonDown(this);""")
        output.Write("cellpadding=""0"" cellspacing=""0"" style=""" & StyleNormal & """>")
        output.Write("<tr>")
        output.Write("<td align=""center"" valign=""center"">" & strtxt & "</td>")
        output.Write("</tr>")
        output.Write("</table>")
        ' Leaving the pressed table calls ButtonHover with false, which restores the normal table
        ' and clears the pressed flag.
        output.Write("<table IsParent=""False"" cellpadding=""0"" cellspacing=""0"" onmouseout=""ButtonHover(false,this);""")
        output.Write("style=""" & StyleDown & """>")
        output.Write("<tr>")
        output.Write("<td align=""center"" valign=""center"">" & strtxt & "</td>")
        output.Write("</tr>")
        output.Write("</table>")
        output.Write("</DIV>")
        MyBase.Render(output)
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        ' The script is registered here because client script blocks have to be registered before
        ' the page renders.
        MyBase.OnPreRender(e)

        ''Register script
        RegisterScript()
    End Sub

    Protected Sub RegisterScript()
        Dim script As New System.Text.StringBuilder

        ' ButtonDown shows only the pressed table and sets bMouseDown. ButtonHover(true) shows the
        ' pressed table while the mouse is held and the hover table otherwise, and
        ' ButtonHover(false) shows the normal table and clears the flag. ButtonHoverOff goes back
        ' to the normal table only when the pressed table is hidden. bMouseDown is one page-wide
        ' variable shared by every button.
        script.Append("<script type=""text/javascript"">" & _
        "var bMouseDown=false;" & _
        "function ButtonDown(oElement){" & _
        "var oH=oElement.parentElement.children[0];" & _
        "var oC=oElement.parentElement.children[1];" & _
        "var oD=oElement.parentElement.children[2];" & _
        "oD.style.display=""inline"";" & _
        "oH.style.display=""none"";" & _
        "oC.style.display=""none"";" & _
        "bMouseDown=true;" & _
        "};" & _
        "function ButtonHover(On,oElement){" & _
        "if(oElement.getAttribute(""IsParent"").toLowerCase()==""true""){" & _
        "var oH=oElement.children[0];" & _
        "var oC=oElement.children[1];" & _
        "var oD=oElement.children[2];" & _
        "}else{" & _
        "var oH=oElement.parentElement.children[0];" & _
        "var oC=oElement.parentElement.children[1];" & _
        "var oD=oElement.parentElement.children[2];" & _
        "};" & _
        "if(On){if(bMouseDown){" & _
        "oH.style.display=""none"";" & _
        "oC.style.display=""none"";" & _
        "oD.style.display=""inline"";" & _
        "}else{" & _
        "oH.style.display=""inline"";" & _
        "oC.style.display=""none"";" & _
        "oD.style.display=""none"";" & _
        "}}else{" & _
        "oH.style.display=""none"";" & _
        "oC.style.display=""inline"";" & _
        "oD.style.display=""none"";" & _
        "bMouseDown=false;}" & _
        "};" & _
        "function ButtonHoverOff(oElement){" & _
        "var oH=oElement.parentElement.children[0];" & _
        "var oC=oElement.parentElement.children[1];" & _
        "var oD=oElement.parentElement.children[2];" & _
        "if(oD.style.display==""none""){" & _
        "oH.style.display=""none"";" & _
        "oC.style.display=""inline"";" & _
        "oD.style.display=""none"";" & _
        "}}" & _
        "</script>")

        ' Under the fixed key, several buttons on one page emit the script only once.
        Page.RegisterClientScriptBlock("ButtonMaker", script.ToString)
    End Sub

End Class
