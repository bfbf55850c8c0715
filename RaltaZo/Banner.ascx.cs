/*
 * A user control that reveals a developer label and link when its host sets ShowDevelopers. The
 * constructor hooks Init, Init hooks Load, and Load reads the flag, so the host must set it before
 * this control's Load runs.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.UI;


namespace RaltaZo
{
	/// <summary>
	///		Summary description for Banner.
	/// </summary>
	public class Banner : System.Web.UI.UserControl
	{
		protected System.Web.UI.WebControls.Label DevelopedByText;
		protected System.Web.UI.WebControls.HyperLink DevelopedByLink;
		protected System.Web.UI.WebControls.AdRotator AdRotator;

		/// <summary>
		/// When false, both controls keep the visibility they were given in markup.
		/// </summary>
		public bool ShowDevelopers = false;

		public Banner()
		{
			Init += new System.EventHandler(Page_Init);
		}

		protected void Page_Init(object sender, EventArgs e)
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{   
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void Page_Load(object sender, EventArgs e)
		{
			if(ShowDevelopers)
			{
				DevelopedByLink.Visible = true;
				DevelopedByText.Visible = true;
			}
		}
	}
}
