/*
 * Page with no logic of its own: the constructor wires Page_Init, which attaches an empty
 * Page_Load handler.
 */
namespace RaltaZo {
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class MatchingPage : System.Web.UI.Page {
		public MatchingPage() {
			Page.Init += new EventHandler(this.Page_Init);
		}
		protected void Page_Init(object sender, EventArgs e) {
			InitializeComponent();
		}
		
		private void InitializeComponent() {    
			this.Load += new EventHandler(this.Page_Load);
		}

		private void Page_Load(object sender, EventArgs e) {
		}

	}
}
