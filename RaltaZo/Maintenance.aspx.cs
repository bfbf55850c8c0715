using System;
using System.Web.UI;

namespace RaltaZo
{
	/// <summary>
	/// Summary description for Maintenance.
	/// </summary>
	public class Maintenance : System.Web.UI.Page
	{
		public Maintenance()
		{
			// Init is hooked in the constructor so that Load is wired before the Load phase.
			Page.Init += new System.EventHandler(Page_Init);
		}


		private void Page_Load(object sender, System.EventArgs e)
		{
			
		}
		private void Page_Init(object sender, EventArgs e)  
		{     
			//
			// CODEGEN : This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
		}
		private void InitializeComponent()  
		{       
			this.Load += new System.EventHandler(this.Page_Load);
		}

	}
}
