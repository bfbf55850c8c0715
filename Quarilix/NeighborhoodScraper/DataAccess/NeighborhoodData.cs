/*
 * Fetches a city's page from a configured web address and turns one row of values scraped from it
 * into a small XML document. GetNeighborhoodInfo drives the flow: GetHTML builds the query and
 * downloads the page, ParseInfo pulls seven fields from it with a regular expression, and
 * GetElement wraps each field as a child element. A failed or empty download yields a document
 * holding only the root element.
 */
using System;
using System.Net;
using System.Text;
using System.Xml;
using System.IO;
using System.Text.RegularExpressions;
using System.Configuration;

namespace Quarilix.NeighborhoodScraper.DataAccess
{
	public class NeighborhoodData
	{
		/// <summary>
		/// Holder passed between the fetch and parse steps; the fetch fills only strURL and
		/// strPage, the parse fills the page and the seven data fields.
		/// </summary>
		private class Result
		{
			public string strURL;
			public string strPage;
			public string strPopulation;
			public string strBigCity;
			public string strDistance;
			public string strTimeZone;
			public string strIncome;
			public string strHousehold;
			public string strUnemployment;
		}
	
		public XmlDocument GetNeighborhoodInfo(string strState, string strCity)
		{
			Result oResult = GetHTML(strState, strCity);
			XmlDocument oDocument = new XmlDocument();
			XmlElement oRootNode = oDocument.CreateElement("NeighborhoodInfo");
			oDocument.AppendChild(oRootNode);

			// A null or empty page leaves the root element without children.
			if(oResult.strPage != null && oResult.strPage.Length > 0)
			{
				// ParseInfo returns a new Result, so strURL from the fetch is not carried over.
				oResult = ParseInfo(oResult.strPage);
				oRootNode.AppendChild(GetElement(oDocument, "Population", oResult.strPopulation));
				oRootNode.AppendChild(GetElement(oDocument, "NearestBigCity", oResult.strBigCity));
				oRootNode.AppendChild(GetElement(oDocument, "Distance", oResult.strDistance));
				oRootNode.AppendChild(GetElement(oDocument, "TimezoneDST", oResult.strTimeZone));
				oRootNode.AppendChild(GetElement(oDocument, "IncomePerCap.", oResult.strIncome));
				oRootNode.AppendChild(GetElement(oDocument, "HouseholdInc.", oResult.strHousehold));
				oRootNode.AppendChild(GetElement(oDocument, "UnemploymentRate", oResult.strUnemployment));
			}

			return oDocument;
		}

		private XmlElement GetElement(XmlDocument oDocument, string strName, string strValue)
		{
			XmlElement oElement = oDocument.CreateElement(strName);
			XmlText oText = oDocument.CreateTextNode(strValue);
			oElement.AppendChild(oText);
			return oElement;
		}

		/// <summary>
		/// WebException is caught here and logged to the console, and strPage stays null. Other
		/// exceptions, including one from EscapeDataString on a null state or city, reach the
		/// caller.
		/// </summary>
		private Result GetHTML(string strState, string strCity)
		{
			WebRequest oReq;
			WebResponse oResponse;
			StreamReader oReader;
			Result oResult = new Result();

			// Reads the base address from the ExternalURL app setting, and the state and city are
			// appended as escaped query values.
			String strExternalURL = System.Configuration.ConfigurationSettings.AppSettings.Get("ExternalURL");

			//assemble query string
			oResult.strURL = strExternalURL + "?State=" + Uri.EscapeDataString(strState) + "&City=" + Uri.EscapeDataString(strCity);
			//strings for response handling
			String htmlResponse;
			StreamReader htmlReader;

			try
			{
				oReq = WebRequest.Create(oResult.strURL);
				oResponse = oReq.GetResponse();
				oReader = new StreamReader(oResponse.GetResponseStream(), Encoding.ASCII);
				oResult.strPage = oReader.ReadToEnd();
				oResponse.Close();
			}

			catch( WebException oWebEx )
			{
				// For protocol errors the error body is read and printed before the exception
				// itself.
				if (oWebEx.Status == WebExceptionStatus.ProtocolError)
				{
					if(oWebEx.Response.GetResponseStream().CanRead)
					{
						htmlReader = new StreamReader(oWebEx.Response.GetResponseStream(), Encoding.ASCII);
						htmlResponse = htmlReader.ReadToEnd();

						//Print out the response for debugging purposes
						Console.WriteLine(htmlResponse);
					}
				}

				else if(oWebEx.Status == WebExceptionStatus.ConnectFailure && oWebEx.Response != null)
				{
					htmlReader = new StreamReader(oWebEx.Response.GetResponseStream(), Encoding.ASCII);
					htmlResponse = htmlReader.ReadToEnd();

					//Print out the response for debugging
					Console.WriteLine(htmlResponse);
				}
		
				// Every WebException path ends here, closing any error response before returning a
				// Result with no page.
				Console.Write(oWebEx.ToString());
				if (oWebEx.Response != null) oWebEx.Response.Close();
			}

			return oResult;
		}

		private Result ParseInfo(string strPage)
		{
			Result oResult = new Result();
			oResult.strPage = strPage;

			// Seven cells in a row, each captured by a named group. Because . does not match a
			// newline, a row must sit on one line, and the greedy .+ groups can stretch across
			// cells if more follow on that line.
			String sPattern = "<td><font color=..8C4510.>(?<population>.+)</font></td><td><font color=..8C4510.>(?<nearestcity>.+)</font></td><td><font color=..8C4510.>(?<distance>.+)</font></td><td><font color=..8C4510.>(?<timezone>.+)</font></td><td><font color=..8C4510.>(?<income>.+)</font></td><td><font color=..8C4510.>(?<household>.+)</font></td><td><font color=..8C4510.>(?<unemployment>.+)</font></td>";
			Regex oRegex = new Regex(sPattern);
			MatchCollection mcMatches = oRegex.Matches(strPage);
			
			// Only the first match is used; with none, the seven fields stay null.
			if(mcMatches.Count > 0)
			{
				Match mMatch = mcMatches[0];
				oResult.strPopulation = mMatch.Groups["population"].ToString();
				oResult.strBigCity = mMatch.Groups["nearestcity"].ToString();
				oResult.strDistance = mMatch.Groups["distance"].ToString();
				oResult.strTimeZone = mMatch.Groups["timezone"].ToString();
				oResult.strIncome = mMatch.Groups["income"].ToString();
				oResult.strHousehold = mMatch.Groups["household"].ToString();
				oResult.strUnemployment = mMatch.Groups["unemployment"].ToString();
			}

			return oResult;
		}
	}
}
