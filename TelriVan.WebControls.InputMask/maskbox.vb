' A TextBox that shows its value poured into a fixed digit template and sends client script that
' keeps typing confined to the template's digit slots. Setting MaskFormat stores both the enum
' value and its underscore template in ViewState. At render time, SetTextIntoMask first rewrites
' Text into that template, and then Render tags the input with the template and the client event
' handlers. OnPreRender registers the shared script block before any of this renders. On the
' server, TextUnMasked turns the posted text back into bare digits.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Each value selects an underscore template in the MaskFormat setter, where every underscore is
''' one digit slot and every other character is a fixed separator.
''' </summary>
Public Enum MaskFormatType
    PhoneNumber
    SocialSecurityNumber
    ZipCode
    TaxIDNumber
    ShortDate
    ShortTime
    LongDate
    LongTime
    DateAndTime
    CanadianSocialInsuranceNumber
End Enum

Public Class MaskBox
    Inherits System.Web.UI.WebControls.TextBox

    '*********************** Public **********************

    <System.ComponentModel.Description("The input mask formats for this control."), _
    System.ComponentModel.DefaultValue(MaskFormatType.PhoneNumber)> Public Property MaskFormat() As MaskFormatType
        Get
            ' When MaskFormat was never set, ViewState holds Nothing, which converts to 0,
            ' PhoneNumber, matching the template the constructor stores.
            Return CType(ViewState("MaskFormat"), MaskFormatType)
        End Get
        Set(ByVal Value As MaskFormatType)
            ViewState("MaskFormat") = Value

            ' Only integers outside the enum, such as CType(42, MaskFormatType), reach Case Else;
            ' the resulting empty mask has no slots, so SetTextIntoMask then leaves Text as it is.
            Select Case Value
                Case MaskFormatType.PhoneNumber
                    ViewState("Mask") = "(___) ___-____"
                Case MaskFormatType.SocialSecurityNumber
                    ViewState("Mask") = "___-__-____"
                Case MaskFormatType.ZipCode
                    ViewState("Mask") = "_____-____"
                Case MaskFormatType.TaxIDNumber
                    ViewState("Mask") = "__-_______"
                Case MaskFormatType.ShortDate
                    ViewState("Mask") = "__/__/__"
                Case MaskFormatType.ShortTime
                    ViewState("Mask") = "__:__"
                Case MaskFormatType.LongDate
                    ViewState("Mask") = "__/__/____"
                Case MaskFormatType.LongTime
                    ViewState("Mask") = "__:__:__"
                Case MaskFormatType.DateAndTime
                    ViewState("Mask") = "__/__/____ __:__"
                Case MaskFormatType.CanadianSocialInsuranceNumber
                    ViewState("Mask") = "___-___-___"
                Case Else
                    ViewState("Mask") = ""
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Keeps only the characters '0' through '9' in order, so "(555) 12_-____" yields "55512" and
    ''' an empty box yields "".
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property TextUnMasked() As String
        Get
            Dim NewText As String = ""
            If Text.Length > 0 Then
                Dim c As Char = Nothing
                For Each c In Text
                    If MaskHelper.IsNumeric(c) Then
                        NewText += c
                    End If
                Next
            End If
            Return NewText
        End Get
    End Property

    ''' <summary>
    ''' Read-only; the template changes only through the MaskFormat setter or the constructor.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Mask() As String
        Get
            Return ViewState("Mask")
        End Get
    End Property

    ''' <summary>
    ''' Seeds the phone template so Mask is usable before MaskFormat is assigned, consistent with
    ''' MaskFormat reading back as PhoneNumber (0) in that case.
    ''' </summary>
    Public Sub New()
        ViewState("Mask") = "(___) ___-____"
    End Sub

    '*********************** Protected **********************

    Dim _mask As String = ""

    ''' <summary>
    ''' SetTextIntoMask must run before MyBase.Render so the value attribute written out already
    ''' carries the formatted text.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        SetTextIntoMask()
        ' The client script reads this attribute with getAttribute("mask") to fill an empty box on
        ' focus and to clear it again on blur.
        Me.Attributes("mask") = Mask
        ' These handler names must match the function names defined in the script that
        ' RegisterScript emits.
        Me.Attributes("OnKeyDown") = "javascript:EE_KeyDown(this);"
        Me.Attributes("OnKeyPress") = "javascript:EE_KeyPress(this);"
        Me.Attributes("OnClick") = "javascript:EE_OnClick(this);"
        Me.Attributes("OnFocus") = "javascript:EE_GotFocus(this);"
        Me.Attributes("OnBlur") = "javascript:EE_LostFocus(this);"
        MyBase.Render(output)
    End Sub

    ''' <summary>
    ''' Counts the underscore slots, keeps at most that many digits from Text, and fills the slots
    ''' left to right. With "___-__-____", Text "12345" becomes "123-45-____", and "123-45-67890"
    ''' has digits "1234567890" trimmed to "123456789", giving "123-45-6789".
    ''' </summary>
    Private Sub SetTextIntoMask()
        ' Set counter and derived text to default value.
        Dim CharPos As Integer = 0
        Dim NewText As String = ""
        Dim c As Char

        ' An empty box is left empty, so the client can show the template on focus and clear it
        ' again on blur if nothing was typed.
        If Text.Length > 0 Then
            For Each c In Mask
                If c = "_" Then CharPos += 1
            Next

            ' With zero slots, as with an empty mask, Text is not rewritten.
            If CharPos > 0 Then
                Dim n As String = MaskHelper.GetNumeric(Text)
                ' Surplus digits are dropped from the right end.
                n = IIf(Len(n) > CharPos, Left(n, CharPos), n)
                ' CharPos is reused here as the 1-based index into n that Mid expects.
                CharPos = 1
                For Each c In Mask
                    If c = "_" Then
                        If CharPos <= n.Length Then
                            NewText += Mid(n, CharPos, 1)
                            CharPos += 1
                        Else
                            ' Unfilled slots keep their underscore, which the client script treats
                            ' as an empty slot it can move the caret onto.
                            NewText += c
                        End If
                    Else
                        NewText += c
                    End If
                Next
                ' Assigning Text stores the formatted value, so both the rendered value and later
                ' reads of Text see it.
                Text = NewText
            End If
        End If
    End Sub

    ''' <summary>
    ''' The script must be registered here, before rendering starts, for the page to include it in
    ''' its output.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        RegisterScript()
    End Sub

    Protected Sub RegisterScript()
        ' The client code treats the caret as a one-character selection (EE_PutCaretPos selects
        ' pos to pos+1, clamped to the last character). It also keeps the value's length equal to
        ' the template's length, because every edit removes one character and inserts one.
        Dim s As New StringBuilder
        s.Append(vbCrLf + vbCrLf)
        s.Append("<script type=text/javascript>")
        s.Append(vbCrLf + vbCrLf)
        s.Append("//Product: Input Mask" + vbCrLf)
        s.Append("//Release: 1.2 (11.19.03)")
        s.Append(vbCrLf + vbCrLf)

        ' EE_KeyPress cancels every keypress and only places digit codes 48 to 57 by overwriting
        ' the slot at the caret. EE_KeyDown takes over Backspace (8), Left (37), Right (39) and
        ' Delete (46). Backspace walks left to the nearest digit, turns it into an underscore, or
        ' stops on an underscore. Arrows skip over separators. EE_SetupCaretPos looks right and
        ' then left for a digit or underscore, and if it finds neither, it replaces the value of a
        ' text input with a red error message.
        s.Append("function EE_IsData(box,pos){" + _
                        "if(pos>=0){" + _
                        "var x=box.value.charCodeAt(pos);" + _
                        "if(x>=48&&x<=57)return true;" + _
                        "else{" + _
                        "return false;" + _
                        "}" + _
                        "}else{" + _
                        "return false;" + _
                        "}" + _
                "};" + _
                "function EE_KeyPress(box){" + _
                        "var k=EE_GetKeyCode();" + _
                        "var c=EE_GetKeyString(k);" + _
                        "var x=EE_getSelectionStart(box);" + _
                        "event.returnValue=false;" + _
                        "if(k>=48&&k<=57)EE_KeyNumber(box,x,c);" + _
                "};" + _
                "function EE_KeyDown(box){" + _
                        "var k=EE_GetKeyCode();" + _
                        "var x=EE_getSelectionStart(box);" + _
                        "if(k==8||k==37||k==39||k==46){" + _
                        "event.returnValue=false;" + _
                        "if(k==8)EE_KeyBackspace(box,x);" + _
                        "else if(k==37)EE_PushCaretPos(box,0);" + _
                        "else if(k==39)EE_PushCaretPos(box,1);" + _
                        "else if(k==46)EE_KeyDelete(box,x);" + _
                        "}" + _
                "};" + _
                "function EE_KeyNumber(box,pos,c){" + _
                        "EE_CutMask(box,pos,1);" + _
                        "EE_InsertChar(box,c,pos);" + _
                        "EE_PutCaretPos(box,pos);" + _
                        "EE_PushCaretPos(box,1);" + _
                "};" + _
                "function EE_KeyDelete(box,pos){" + _
                        "EE_CutMask(box,pos,1);" + _
                        "EE_InsertChar(box,""_"",pos);" + _
                        "EE_PutCaretPos(box,pos);" + _
                "};" + _
                "function EE_KeyBackspace(box,pos){" + _
                        "var done=false;" + _
                        "var oP=pos;" + _
                        "while(done==false&&pos>0){" + _
                        "var x=EE_CharAtCaretPos(box,pos-1);" + _
                        "if(EE_IsData(box,pos-1)){" + _
                        "EE_CutMask(box,pos,0);" + _
                        "EE_InsertChar(box,""_"",pos-1);" + _
                        "done=true;" + _
                        "EE_PutCaretPos(box,pos-1);" + _
                        "}else if(x==""_""){" + _
                        "done=true;" + _
                        "EE_PutCaretPos(box,pos-1);" + _
                        "};" + _
                        "pos--;" + _
                        "};" + _
                        "if(!done)EE_PutCaretPos(box,oP);" + _
                "};" + _
                "function EE_PushCaretPos(box,direction){" + _
                        "var k=EE_getSelectionStart(box);" + _
                        "var x=EE_CharAtCaretPos(box,k);" + _
                        "do{" + _
                        "if(direction==0){" + _
                        "if(k>0)EE_PutCaretPos(box,--k);" + _
                        "}else{" + _
                        "if(k<box.value.length-1)EE_PutCaretPos(box,++k);" + _
                        "};" + _
                        "x=EE_CharAtCaretPos(box,k);" + _
                        "}while(x!=""_""&&k<box.value.length-1&&k!=0&&!EE_IsData(box,k));" + _
                        "EE_SetupCaretPos(box);" + _
                "};" + _
                "function EE_InsertChar(box,c,pos){" + _
                        "var x=box.value;" + _
                        "var before=x.substring(0,pos);" + _
                        "var after=x.substring(pos,x.length);" + _
                        "box.value=before+c+after;" + _
                "};" + _
                "function EE_CutMask(box,k,direction){" + _
                        "var x=box.value;" + _
                        "if(direction==0){" + _
                        "var before=x.substring(0,k-1);" + _
                        "var after=x.substring(k,x.length);" + _
                        "}else{" + _
                        "var before=x.substring(0,k);" + _
                        "var after=x.substring(k+1,x.length);" + _
                        "};" + _
                        "box.value=before+after;" + _
                "};" + _
                "function EE_OnClick(box){" + _
                        "var x=EE_getSelectionStart(box);" + _
                        "EE_PutCaretPos(box,x);" + _
                        "EE_SetupCaretPos(box);" + _
                "};" + _
                "function EE_GetKeyCode(){" + _
                        "var code=(document.layers)?evt.which:event.keyCode;" + _
                        "return code;" + _
                "};" + _
                "function EE_GetKeyString(code){" + _
                        "var x=String.fromCharCode(code);" + _
                        "return x;" + _
                "};" + _
                "function EE_CharAtCaretPos(box,pos){" + _
                        "var x=box.value.split("""");" + _
                        "if(pos>=0&&pos<x.length)" + _
                        "return x[pos];" + _
                        "else{" + _
                        "return """";" + _
                        "}" + _
                "};" + _
                "function EE_SetupCaretPos(box){" + _
                        "var x=EE_getSelectionStart(box);" + _
                        "var found=false;" + _
                        "var oP=x;" + _
                        "while(x<box.value.length-1&&found==false){" + _
                        "var y=EE_CharAtCaretPos(box,x);" + _
                        "if(EE_IsData(box,x)||y==""_""){" + _
                        "EE_PutCaretPos(box,x);" + _
                        "found=true;" + _
                        "};" + _
                        "x++;" + _
                        "};" + _
                        "if(!found){" + _
                        "while(x>=0&&found==false){" + _
                        "var y=EE_CharAtCaretPos(box,x);" + _
                        "if(EE_IsData(box,x)||y==""_""){" + _
                        "EE_PutCaretPos(box,x);" + _
                        "found=true;" + _
                        "};" + _
                        "x--;" + _
                        "}" + _
                        "};" + _
                        "if(!found){" + _
                        "if(box.type==""text""){" + _
                        "box.style.color=""rgb(255,0,0)"";" + _
                        "box.value=""< invalid mask >"";" + _
                        "}" + _
                        "}" + _
                "};" + _
                "function EE_PutCaretPos(box,pos){" + _
                        "if(pos<=0)pos=0;" + _
                        "if(pos>=box.value.length-1)pos=box.value.length-1;" + _
                        "if(box.createTextRange){" + _
                        "var r=box.createTextRange();" + _
                        "r.moveStart('character',pos);" + _
                        "r.moveEnd('character',pos+1-box.value.length);" + _
                        "r.select();" + _
                        "}else box.setSelectionRange(pos,pos+1);" + _
                "};" + _
                "function EE_getSelectionStart(box){" + _
                        "if(box.createTextRange){" + _
                        "range=document.selection.createRange().duplicate();" + _
                        "range.moveEnd(""character"",box.value.length);" + _
                        "pos=box.value.lastIndexOf(range.text);" + _
                        "if(range.text=="""")pos=box.value.length;" + _
                        "return pos;" + _
                        "}else{" + _
                        "return box.selectionStart;" + _
                        "}" + _
                "};" + _
                "function EE_getSelectionEnd(box){" + _
                        "if(box.createTextRange){" + _
                        "range=document.selection.createRange().duplicate();" + _
                        "range.moveStart(""character"",-box.value.length);" + _
                        "pos=range.text.length;" + _
                        "return pos;" + _
                        "}else{" + _
                        "return box.selectionEnd;" + _
                        "}" + _
                "};" + _
                "function EE_GotFocus(box){" + _
                        "EE_DisplayMask(box);" + _
                        "EE_PutCaretPos(box,0);" + _
                        "EE_SetupCaretPos(box);" + _
                "};" + _
                "function EE_DisplayMask(box){" + _
                        "if(box.value=="""")box.value=box.getAttribute(""mask"");" + _
                "};" + _
                "function EE_LostFocus(box){" + _
                        "if(box.value==box.getAttribute(""mask""))box.value="""";}")


        s.Append(vbCrLf + vbCrLf)
        s.Append("</script>")
        s.Append(vbCrLf)

        ' Page ignores further registrations under the same key, so a page holding several
        ' MaskBoxes still emits one copy of the script.
        Page.RegisterClientScriptBlock("InputMask", s.ToString)
    End Sub
End Class
