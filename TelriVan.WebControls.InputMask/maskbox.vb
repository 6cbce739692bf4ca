Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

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
            ' When nothing is stored, the cast yields 0, which is PhoneNumber. That matches the
            ' default attribute and the mask set in the constructor.
            Return CType(ViewState("MaskFormat"), MaskFormatType)
        End Get
        Set(ByVal Value As MaskFormatType)
            ' The mask is stored beside the format so Mask survives postbacks. Each underscore is
            ' one digit slot.
            ViewState("MaskFormat") = Value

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
                    ' An empty mask has no slots, so SetTextIntoMask leaves Text as typed.
                    ViewState("Mask") = ""
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Only ASCII digits of Text are kept, so "(123) 456-7890" gives "1234567890" and unfilled
    ''' underscores drop out.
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

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Mask() As String
        Get
            Return ViewState("Mask")
        End Get
    End Property

    Public Sub New()
        ' This must equal the PhoneNumber mask so Mask and MaskFormat agree before MaskFormat is
        ' first set.
        ViewState("Mask") = "(___) ___-____"
    End Sub

    '*********************** Protected **********************

    Dim _mask As String = ""

    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        ' Masking runs before MyBase.Render so the value written to the page is the formatted one.
        SetTextIntoMask()
        ' The client script reads this attribute with getAttribute("mask") to fill an empty box on
        ' focus and to clear it again on blur.
        Me.Attributes("mask") = Mask
        ' These handler names must match the functions emitted by RegisterScript.
        Me.Attributes("OnKeyDown") = "javascript:EE_KeyDown(this);"
        Me.Attributes("OnKeyPress") = "javascript:EE_KeyPress(this);"
        Me.Attributes("OnClick") = "javascript:EE_OnClick(this);"
        Me.Attributes("OnFocus") = "javascript:EE_GotFocus(this);"
        Me.Attributes("OnBlur") = "javascript:EE_LostFocus(this);"
        MyBase.Render(output)
    End Sub

    Private Sub SetTextIntoMask()
        ' Set counter and derived text to default value.
        Dim CharPos As Integer = 0
        Dim NewText As String = ""
        Dim c As Char

        ' Empty Text stays empty, so an unfilled box does not render as the bare mask.
        If Text.Length > 0 Then
            ' Count the digit slots; the phone mask has ten.
            For Each c In Mask
                If c = "_" Then CharPos += 1
            Next

            If CharPos > 0 Then
                Dim n As String = MaskHelper.GetNumeric(Text)
                ' Digits beyond the slot count are dropped, so twelve digits in a ten-slot mask
                ' keep the first ten.
                n = IIf(Len(n) > CharPos, Left(n, CharPos), n)
                ' Mid is 1-based, so the counter restarts at 1 to index the digits.
                CharPos = 1
                For Each c In Mask
                    ' Slots fill left to right, and once the digits run out the remaining slots
                    ' keep their underscore. With the phone mask, "123-45" renders as "(123)
                    ' 45_-____".
                    If c = "_" Then
                        If CharPos <= n.Length Then
                            NewText += Mid(n, CharPos, 1)
                            CharPos += 1
                        Else
                            NewText += c
                        End If
                    Else
                        NewText += c
                    End If
                Next
                Text = NewText
            End If
        End If
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        ' The script block is registered here so it is in place before any rendering starts.
        RegisterScript()
    End Sub

    Protected Sub RegisterScript()
        Dim s As New StringBuilder
        s.Append(vbCrLf + vbCrLf)
        s.Append("<script type=text/javascript>")
        s.Append(vbCrLf + vbCrLf)
        s.Append("//Product: Input Mask" + vbCrLf)
        s.Append("//Release: 1.2 (11.19.03)")
        s.Append(vbCrLf + vbCrLf)

        ' Editing works in overwrite mode: each typed digit or delete cuts one character at the
        ' caret and inserts one, so the value keeps its length. KeyPress cancels every key and
        ' inserts only codes 48 to 57, and KeyDown takes over backspace, delete and the left and
        ' right arrows. Backspace walks left past literal characters until it reaches a digit or
        ' an underscore. When focus finds no digit or underscore anywhere, a text box shows "<
        ' invalid mask >" in red.
        s.Append("function EE_IsData($a,$b){" + _
                        "if($b>=0){" + _
                        "var x=$a.value.charCodeAt($b);" + _
                        "if(x>=48&&x<=57)return true;" + _
                        "else{" + _
                        "return false;" + _
                        "}" + _
                        "}else{" + _
                        "return false;" + _
                        "}" + _
                "};" + _
                "function EE_KeyPress($a){" + _
                        "var k=EE_GetKeyCode();" + _
                        "var c=EE_GetKeyString(k);" + _
                        "var x=EE_getSelectionStart($a);" + _
                        "event.returnValue=false;" + _
                        "if(k>=48&&k<=57)EE_KeyNumber($a,x,c);" + _
                "};" + _
                "function EE_KeyDown($a){" + _
                        "var k=EE_GetKeyCode();" + _
                        "var x=EE_getSelectionStart($a);" + _
                        "if(k==8||k==37||k==39||k==46){" + _
                        "event.returnValue=false;" + _
                        "if(k==8)EE_KeyBackspace($a,x);" + _
                        "else if(k==37)EE_PushCaretPos($a,0);" + _
                        "else if(k==39)EE_PushCaretPos($a,1);" + _
                        "else if(k==46)EE_KeyDelete($a,x);" + _
                        "}" + _
                "};" + _
                "function EE_KeyNumber($a,$b,c){" + _
                        "EE_CutMask($a,$b,1);" + _
                        "EE_InsertChar($a,c,$b);" + _
                        "EE_PutCaretPos($a,$b);" + _
                        "EE_PushCaretPos($a,1);" + _
                "};" + _
                "function EE_KeyDelete($a,$b){" + _
                        "EE_CutMask($a,$b,1);" + _
                        "EE_InsertChar($a,""_"",$b);" + _
                        "EE_PutCaretPos($a,$b);" + _
                "};" + _
                "function EE_KeyBackspace($a,$b){" + _
                        "var $z=false;" + _
                        "var oP=$b;" + _
                        "while($z==false&&$b>0){" + _
                        "var x=EE_CharAtCaretPos($a,$b-1);" + _
                        "if(EE_IsData($a,$b-1)){" + _
                        "EE_CutMask($a,$b,0);" + _
                        "EE_InsertChar($a,""_"",$b-1);" + _
                        "$z=true;" + _
                        "EE_PutCaretPos($a,$b-1);" + _
                        "}else if(x==""_""){" + _
                        "$z=true;" + _
                        "EE_PutCaretPos($a,$b-1);" + _
                        "};" + _
                        "$b--;" + _
                        "};" + _
                        "if(!$z)EE_PutCaretPos($a,oP);" + _
                "};" + _
                "function EE_PushCaretPos($a,$d){" + _
                        "var k=EE_getSelectionStart($a);" + _
                        "var x=EE_CharAtCaretPos($a,k);" + _
                        "do{" + _
                        "if($d==0){" + _
                        "if(k>0)EE_PutCaretPos($a,--k);" + _
                        "}else{" + _
                        "if(k<$a.value.length-1)EE_PutCaretPos($a,++k);" + _
                        "};" + _
                        "x=EE_CharAtCaretPos($a,k);" + _
                        "}while(x!=""_""&&k<$a.value.length-1&&k!=0&&!EE_IsData($a,k));" + _
                        "EE_SetupCaretPos($a);" + _
                "};" + _
                "function EE_InsertChar($a,c,$b){" + _
                        "var x=$a.value;" + _
                        "var $e=x.substring(0,$b);" + _
                        "var $f=x.substring($b,x.length);" + _
                        "$a.value=$e+c+$f;" + _
                "};" + _
                "function EE_CutMask($a,k,$d){" + _
                        "var x=$a.value;" + _
                        "if($d==0){" + _
                        "var $e=x.substring(0,k-1);" + _
                        "var $f=x.substring(k,x.length);" + _
                        "}else{" + _
                        "var $e=x.substring(0,k);" + _
                        "var $f=x.substring(k+1,x.length);" + _
                        "};" + _
                        "$a.value=$e+$f;" + _
                "};" + _
                "function EE_OnClick($a){" + _
                        "var x=EE_getSelectionStart($a);" + _
                        "EE_PutCaretPos($a,x);" + _
                        "EE_SetupCaretPos($a);" + _
                "};" + _
                "function EE_GetKeyCode(){" + _
                        "var $g=(document.layers)?$h.which:event.keyCode;" + _
                        "return $g;" + _
                "};" + _
                "function EE_GetKeyString($g){" + _
                        "var x=String.fromCharCode($g);" + _
                        "return x;" + _
                "};" + _
                "function EE_CharAtCaretPos($a,$b){" + _
                        "var x=$a.value.split("""");" + _
                        "if($b>=0&&$b<x.length)" + _
                        "return x[$b];" + _
                        "else{" + _
                        "return """";" + _
                        "}" + _
                "};" + _
                "function EE_SetupCaretPos($a){" + _
                        "var x=EE_getSelectionStart($a);" + _
                        "var $i=false;" + _
                        "var oP=x;" + _
                        "while(x<$a.value.length-1&&$i==false){" + _
                        "var y=EE_CharAtCaretPos($a,x);" + _
                        "if(EE_IsData($a,x)||y==""_""){" + _
                        "EE_PutCaretPos($a,x);" + _
                        "$i=true;" + _
                        "};" + _
                        "x++;" + _
                        "};" + _
                        "if(!$i){" + _
                        "while(x>=0&&$i==false){" + _
                        "var y=EE_CharAtCaretPos($a,x);" + _
                        "if(EE_IsData($a,x)||y==""_""){" + _
                        "EE_PutCaretPos($a,x);" + _
                        "$i=true;" + _
                        "};" + _
                        "x--;" + _
                        "}" + _
                        "};" + _
                        "if(!$i){" + _
                        "if($a.type==""text""){" + _
                        "$a.style.color=""rgb(255,0,0)"";" + _
                        "$a.value=""< invalid mask >"";" + _
                        "}" + _
                        "}" + _
                "};" + _
                "function EE_PutCaretPos($a,$b){" + _
                        "if($b<=0)$b=0;" + _
                        "if($b>=$a.value.length-1)$b=$a.value.length-1;" + _
                        "if($a.createTextRange){" + _
                        "var r=$a.createTextRange();" + _
                        "r.moveStart('character',$b);" + _
                        "r.moveEnd('character',$b+1-$a.value.length);" + _
                        "r.select();" + _
                        "}else $a.setSelectionRange($b,$b+1);" + _
                "};" + _
                "function EE_getSelectionStart($a){" + _
                        "if($a.createTextRange){" + _
                        "$k=document.selection.createRange().duplicate();" + _
                        "$k.moveEnd(""character"",$a.value.length);" + _
                        "$b=$a.value.lastIndexOf($k.text);" + _
                        "if($k.text=="""")$b=$a.value.length;" + _
                        "return $b;" + _
                        "}else{" + _
                        "return $a.selectionStart;" + _
                        "}" + _
                "};" + _
                "function EE_getSelectionEnd($a){" + _
                        "if($a.createTextRange){" + _
                        "$k=document.selection.createRange().duplicate();" + _
                        "$k.moveStart(""character"",-$a.value.length);" + _
                        "$b=$k.text.length;" + _
                        "return $b;" + _
                        "}else{" + _
                        "return $a.selectionEnd;" + _
                        "}" + _
                "};" + _
                "function EE_GotFocus($a){" + _
                        "EE_DisplayMask($a);" + _
                        "EE_PutCaretPos($a,0);" + _
                        "EE_SetupCaretPos($a);" + _
                "};" + _
                "function EE_DisplayMask($a){" + _
                        "if($a.value=="""")$a.value=$a.getAttribute(""mask"");" + _
                "};" + _
                "function EE_LostFocus($a){" + _
                        "if($a.value==$a.getAttribute(""mask""))$a.value="""";}")


        s.Append(vbCrLf + vbCrLf)
        s.Append("</script>")
        s.Append(vbCrLf)

        ' The key "InputMask" registers the block once per page, so several MaskBox controls share
        ' one copy of the functions.
        Page.RegisterClientScriptBlock("InputMask", s.ToString)
    End Sub
End Class
