using System;
using System.Xml;
using System.Collections;
using Quarilix.Matching.DataAccess;

namespace Quarilix.Matching.BusinessRules
{
	/// <summary>
	/// Summary description for MatchingEngine.
	/// </summary>
	public class MatchingEngine
	{
		/// <summary>
		/// Criteria collected from the request are kept here. GoMatch clears them first, so each call
		/// sends only its own request's criteria.
		/// </summary>
		ArrayList criteriaList = new ArrayList();
		public MatchingEngine()
		{}

		private void Add(Criterion customerCriterion)
		{
			criteriaList.Add(customerCriterion);
		}
		
		private ItemDataSet ExecMatch()
		{
			ItemAccess aItemAccess = new ItemAccess();
			return aItemAccess.GetItems(criteriaList); 
		}

		public string GoMatch(string xmlMatchCriteria)
		{
			XmlDocument aXmlDocument = new XmlDocument();
			// With no resolver, external entities and DTDs in the request are not fetched.
			aXmlDocument.XmlResolver = null;
			try
			{
				aXmlDocument.LoadXml(xmlMatchCriteria);
			}
			catch
			{
				// The whole request string is echoed into the message, so it can be long.
				throw new Exception("No XML document could be created using the string: " + xmlMatchCriteria);
			}

			// add each child of the document element to the ArrayList as Criterion objects
			XmlNodeList xmlNodeList = aXmlDocument.GetElementsByTagName("MatchingRequest");
			// Zero or several MatchingRequest elements are rejected; every child node, text nodes
			// included, becomes a Criterion.
			if (xmlNodeList.Count == 1)
			{
				criteriaList.Clear();
				for (int i = 0; i < xmlNodeList.Item(0).ChildNodes.Count; i++)
				{
					Criterion aCriterion = new Criterion(xmlNodeList.Item(0).ChildNodes.Item(i));
					this.Add(aCriterion);
				}
			}
			else
				throw new Exception("Only one element with the name 'MatchingRequest' is allowed.");

			ItemDataSet itemDataSet = this.ExecMatch();

			// the returned dataset is returned in XML format; the dataset
			// is converted into an XmlDataDocument object
			string strXmlDoc;
			// A null dataset yields an empty string rather than an exception.
			if(itemDataSet == null)	
			{
				strXmlDoc = "";				
			}
			else
			{
				XmlDataDocument xmlDataDocument = new XmlDataDocument(itemDataSet);
				strXmlDoc = xmlDataDocument.OuterXml;
				xmlDataDocument = null;
			}

			itemDataSet = null;

			return strXmlDoc;			
		}

		private void Flush()
		{
			criteriaList = null;
		}

	}
}
