/*
 * Page with no logic of its own: the constructor wires Page_Init, which attaches an empty
 * Page_Load handler to the page.
 */
namespace RaltaZo {
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class ProductDetailPage : System.Web.UI.Page {
		public ProductDetailPage() {
			Page.Init += new EventHandler(this.Page_Init);
		}
		private void Page_Load(object sender, System.EventArgs e) {
		}
		private void Page_Init(object sender, EventArgs e) {
			InitializeComponent();
		}		
		private void InitializeComponent() {    
			this.Load += new EventHandler(this.Page_Load);
		}
	}
}
