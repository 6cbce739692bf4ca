<%@ Page Language="C#" %>
<script runat="server">
protected override void OnInit(EventArgs e)
{
	base.OnInit(e);
	// ButtonMaker.ButtonMaker is created in code: the Register form cannot name a class called like its namespace.
	global::ButtonMaker.ButtonMaker button = new global::ButtonMaker.ButtonMaker();
	button.ID = "ButtonMaker1";
	button.Text = "Click me";
	button.Click += ButtonMaker1_Click;
	ButtonHolder.Controls.Add(button);
}

private void ButtonMaker1_Click(object sender, EventArgs e)
{
	int clicks = (ViewState["Clicks"] == null ? 0 : (int)ViewState["Clicks"]) + 1;
	ViewState["Clicks"] = clicks;
	Label1.Text = "Clicks: " + clicks;
}
</script>
<html>
<body>
<form id="Form1" runat="server">
<asp:PlaceHolder id="ButtonHolder" runat="server" />
<asp:Label id="Label1" runat="server" />
</form>
</body>
</html>
