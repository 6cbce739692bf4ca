<%@ Page Language="C#" AutoEventWireup="false" Inherits="SampleProject._default" %>
<%@ Register TagPrefix="cc1" Namespace="TelriVan.WebControls.InputMask" Assembly="TelriVanWebControlsInputMask" %>
<html>
<body>
<form id="Form1" runat="server">
<cc1:MaskBox id="MaskBox1" runat="server" />
<asp:Button id="Button1" runat="server" Text="Button" />
<br>
<asp:Label id="Label1" runat="server" />
</form>
</body>
</html>
