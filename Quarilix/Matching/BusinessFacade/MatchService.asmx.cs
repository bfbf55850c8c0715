using System;
using System.Web.Services;
using Quarilix.Matching.BusinessRules;

namespace Quarilix.Matching.BusinessFacade
{
	/// <summary>
	/// Each method hands the request to the matching rules; failures are logged, then raised again
	/// so the caller gets a SOAP fault.
	/// </summary>
	[WebService(Namespace = "#Quarilix")]
	public class MatchService : WebService
	{
		private const string csSourceObject = "Quarilix.Matching.BusinessFacade.MatchService";
		private const string csStackTrace = "Stacktrace: ";

		[WebMethod]
		public string GetMatchingItems(string xmlCriteria)
		{
			try
			{
				return new MatchingEngine().GoMatch(xmlCriteria);
			}
			catch (Exception ex)
			{
				System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + "\r\n" + csStackTrace + ex.StackTrace);
				throw;
			}
		}

		[WebMethod]
		public void GetProperties(ref string xmlPropertySchema, ref string xmlPropertyRange)
		{
			try
			{
				new XmlSchemaEngine().GetPropertiesSchema(ref xmlPropertySchema, ref xmlPropertyRange);
			}
			catch (Exception ex)
			{
				System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + "\r\n" + csStackTrace + ex.StackTrace);
				throw;
			}
		}
	}
}
