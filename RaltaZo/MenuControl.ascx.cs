/*
 * Shows the two filler images fill_left and fill_right only when the user agent contains MSIE, and
 * hides them for every other or missing user agent.
 */
namespace RaltaZo {
	using System;
	using System.Drawing;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public abstract class MenuControl : System.Web.UI.UserControl {
		public MenuControl() {
			Init += new System.EventHandler(this.Page_Init);
		}
		private void Page_Load(object sender, System.EventArgs e) {
			string userAgent = Request.UserAgent;
			// The null check comes first because IndexOf cannot be called on a null user agent.
			if (userAgent == null || userAgent.IndexOf("MSIE") == -1) {
				fill_left.Visible = false;
				fill_right.Visible = false;
			}
		}
		private void Page_Init(object sender, EventArgs e) {
			InitializeComponent();
		}		
		private void InitializeComponent() {    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		protected System.Web.UI.WebControls.Image fill_left;
		protected System.Web.UI.WebControls.Image fill_right;
	}
}
