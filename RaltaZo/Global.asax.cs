/*
 * Application-level event hooks. Only Application_Error does any work.
 */
using System;
using System.Web;
using System.Web.SessionState;


namespace RaltaZo
{
	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		protected void Application_Start(Object sender, EventArgs e)
		{

		}
     
		protected void Session_Start(Object sender, EventArgs e)
		{

		}

		protected void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{

		}

		protected void Session_End(Object sender, EventArgs e)
		{

		}

		protected void Application_End(Object sender, EventArgs e)
		{

		}

		/// <summary>
		/// An unhandled exception from a request is written to the event log through EventLogger,
		/// then the browser is sent to Maintenance.aspx. Logging comes first because the redirect
		/// ends the current response.
		/// </summary>
		protected void Application_Error(Object sender, EventArgs e)
		{
			EventLogger.LogException(Server.GetLastError());
			Response.Redirect("Maintenance.aspx");
		}

	}
}
