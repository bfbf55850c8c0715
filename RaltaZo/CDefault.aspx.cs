/*
 * A page whose Load turns on the developer credits in its Banner1 control. ASP.NET runs a page's
 * Load before the Load of its child controls, so the flag is set in time for Banner's check.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace RaltaZo
{
	/// <summary>
	/// Summary description for CDefault.
	/// </summary>
	public class CDefault : System.Web.UI.Page
	{
		protected RaltaZo.Banner Banner1;

		public CDefault()
		{
			Page.Init += new System.EventHandler(Page_Init);
		}
		protected void Page_Init(object sender, EventArgs e)
		{
			InitializeComponent();
		}
		private void InitializeComponent()
		{   
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			Banner1.ShowDevelopers = true;
		}
	}
}
