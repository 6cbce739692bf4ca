/*
 * Code-behind page that, on button click, writes the mask box's format, mask, text and unmasked
 * text into a label.
 */
namespace SampleProject
{
	using TelriVan.WebControls.InputMask;
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class _default : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button Button1;
		protected MaskBox MaskBox1;
		protected System.Web.UI.WebControls.Label Label1;

		public _default()
		{
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		protected override void OnInit(System.EventArgs e)
		{
			// Hooking the handlers here registers Page_Load before the page raises its Load event.
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			Button1.Click += new System.EventHandler(Button1_Click);
			this.Load += new System.EventHandler(Page_Load);
		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			Label1.Text = "Mask Format: " + MaskBox1.MaskFormat.ToString();
			// The label renders its text as HTML, so the literal br tags break lines while
			// encoding keeps the box's strings from being read as markup.
			Label1.Text += "<br>Mask: " + HttpUtility.HtmlEncode(MaskBox1.Mask);
			Label1.Text += "<br>Text: " + HttpUtility.HtmlEncode(MaskBox1.Text);
			Label1.Text += "<br>Text Un-Masked: " + HttpUtility.HtmlEncode(MaskBox1.TextUnMasked);
		} 
	}
}
