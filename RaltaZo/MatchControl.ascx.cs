/*
 * Turns the questionnaire answers held in session into a two-column list of fully matching
 * products. On load it needs a "root" request parameter. It uses that value to pick a product
 * definition from the cached ProductDef.xml and loads the criteria file the definition names. It
 * then builds a matching request from the answers, sends it to MatchService, and passes the items
 * that match 100 percent to InfoRetrievalFacade. The result is read into an XmlDataDocument using
 * a schema cached per product type, then bound to Resultset. When there are no usable answers, no
 * matches or no product info, the user is redirected back to the questionnaire with a retry code;
 * other failures are logged and end in an exception from FillResultSet.
 */
namespace RaltaZo {
	using System;
	using System.Data;
	using System.IO;
	using System.Web;
	using System.Xml;
	using System.Web.UI;
	using System.Web.Caching;
	using RaltaZo.Quarilix.Matching.BusinessFacade;
	using System.Web.UI.WebControls;
	using RaltaZo.Quarilix.InfoRetrieval.BusinessFacade;

	public class MatchControl : System.Web.UI.UserControl {
		public MatchControl() {
			// The constructor hooks Page_Init, which in turn attaches Page_Load; without this
			// chain the control never builds its result.
			Init += new System.EventHandler(Page_Init);
		}
		protected Label MessageLabel;
		protected Label Title;
		protected System.Web.UI.WebControls.DataList Resultset;

		protected void Page_Init(object sender, EventArgs e) {
			InitializeComponent();
		}

		private void InitializeComponent() {    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#region Methods
		/// <summary>
		/// Quotes a value for use inside an XPath expression. With no double quote it is wrapped in
		/// double quotes; with no apostrophe it is wrapped in apostrophes; with both it becomes a
		/// concat() call. For example, a"b becomes concat("a", '"', "b").
		/// </summary>
		private static string XPathLiteral(string value) {
			if (value.IndexOf('"') == -1)
				return "\"" + value + "\"";
			if (value.IndexOf('\'') == -1)
				return "'" + value + "'";
			return "concat(\"" + value.Replace("\"", "\", '\"', \"") + "\")";
		}
		/// <summary>
		/// Returns the parsed ProductDef.xml from the application cache under "DefDoc", loading it
		/// from the current request folder on a miss. The CacheDependency on the file drops the
		/// entry when the file changes. Any exception yields null without logging, and the caller
		/// logs it.
		/// </summary>
		private XmlDocument ProductDef() {
			XmlDocument _defdocument = null;
			try {
				_defdocument = (XmlDocument)Cache["DefDoc"];
				if (_defdocument == null) {
					_defdocument = new XmlDocument();
					_defdocument.Load(Context.Server.MapPath(".") + "\\ProductDef.xml");
					Cache.Add("DefDoc",_defdocument,new CacheDependency(Context.Server.MapPath(".")+ "\\ProductDef.xml"),Cache.NoAbsoluteExpiration,Cache.NoSlidingExpiration,CacheItemPriority.BelowNormal,null);
				}
			}
			catch {
				_defdocument = null;
			}
			return _defdocument;
		}
		/// <summary>
		/// Same cache-or-load pattern as ProductDef, keyed by the file name itself. Filename is
		/// appended to the mapped folder with no separator, so the value from the Criteria
		/// attribute must carry its own leading backslash.
		/// </summary>
		private XmlDocument LoadCriteria(string Filename) {
			XmlDocument _criteriadocument = null;
			try {
				_criteriadocument = (XmlDocument)Cache[Filename];
				if (_criteriadocument == null) {
					_criteriadocument = new XmlDocument();
					_criteriadocument.Load(Context.Server.MapPath(".") + Filename);
					Cache.Add(Filename,_criteriadocument,new CacheDependency(Context.Server.MapPath(".")+ Filename),Cache.NoAbsoluteExpiration,Cache.NoSlidingExpiration,CacheItemPriority.BelowNormal,null);
				}
			}
			catch {
				_criteriadocument = null;
			}
			return _criteriadocument;
		}
		/// <summary>
		/// Builds one child of MatchingRequest for each UserAnswer whose QuestionId has a
		/// criterium. The element is named after the criterium's matchingid and has Operator,
		/// Value1 and Value2 attributes. For example, an answer with MinAnswer 10 and MaxAnswer 20
		/// on a Between criterium with matchingid Price gives Price Operator="Between" Value1="10"
		/// Value2="20". Answers without a criterium are only logged, so the root can end up empty.
		/// </summary>
		private XmlDocument CreateMatchingDoc(XmlDocument AnswerDoc, XmlDocument CriteriaDoc) {
			XmlDocument _matchingdoc = new XmlDocument();

			XmlElement _matchingrequest = _matchingdoc.CreateElement("MatchingRequest");
			_matchingdoc.AppendChild(_matchingrequest);

			XmlNodeList _answerlist = AnswerDoc.SelectNodes("//UserAnswer");
			foreach (XmlElement _answer in _answerlist) {
				string _questionid = _answer.GetAttribute("QuestionId");
				XmlElement _criterium = (XmlElement)CriteriaDoc.SelectSingleNode("//criterium[@questionid = \"" + _questionid + "\"]");
				if (_criterium != null) {
					switch(_criterium.GetAttribute("operator")) {
						case "Between":
							XmlElement _criteria = _matchingdoc.CreateElement(_criterium.GetAttribute("matchingid"));
							XmlAttribute _oper = _matchingdoc.CreateAttribute("Operator");
							_oper.Value = "Between";
							_criteria.Attributes.Append(_oper);
							XmlAttribute _value1 = _matchingdoc.CreateAttribute("Value1");
							_value1.Value = _answer.GetAttribute("MinAnswer");
							_criteria.Attributes.Append(_value1);
							XmlAttribute _value2 = _matchingdoc.CreateAttribute("Value2");
							_value2.Value = _answer.GetAttribute("MaxAnswer");
							_criteria.Attributes.Append(_value2);
							_matchingrequest.AppendChild(_criteria);
							break;
						// Every operator other than Between is passed through as written, with the
						// single Answer value and an empty Value2.
						default:
							XmlElement _criteria2 = _matchingdoc.CreateElement(_criterium.GetAttribute("matchingid"));
							XmlAttribute _oper2 = _matchingdoc.CreateAttribute("Operator");
							_oper2.Value = _criterium.GetAttribute("operator");
							_criteria2.Attributes.Append(_oper2);
							XmlAttribute _value12 = _matchingdoc.CreateAttribute("Value1");
							_value12.Value = _answer.GetAttribute("Answer");
							_criteria2.Attributes.Append(_value12);
							XmlAttribute _value22 = _matchingdoc.CreateAttribute("Value2");
							_value22.Value = string.Empty;
							_criteria2.Attributes.Append(_value22);
							_matchingrequest.AppendChild(_criteria2);
							break;
					}
				}
				else
					EventLogger.LogInformation("Answer for question #" + _questionid + " not used in matching process.");
			}
			return _matchingdoc;
		}
		/// <summary>
		/// Wraps the matched item codes in an INFOREQUEST of TYPE List, with the definition's
		/// OrderBy and SortOrder attributes. PercentMatch is compared as the text "100", so partial
		/// matches never reach info retrieval. Null is returned when nothing qualifies, and the
		/// caller turns that into a retry=2 redirect.
		/// </summary>
		private XmlDocument CreateInfoRequestDoc(XmlDocument MatchDoc,string ProductTypeName,string OrderBy,string SortOrder) {
			XmlDocument _inforequest = new XmlDocument();
			XmlElement _inforequesttag = _inforequest.CreateElement("INFOREQUEST");
			XmlAttribute _orderby = _inforequest.CreateAttribute("OrderBy");
			_orderby.Value = OrderBy;
			_inforequesttag.Attributes.Append(_orderby);
			XmlAttribute _sortorder = _inforequest.CreateAttribute("SortOrder");
			_sortorder.Value = SortOrder;
			_inforequesttag.Attributes.Append(_sortorder);
			
			_inforequest.AppendChild(_inforequesttag);
			XmlElement _type = _inforequest.CreateElement("TYPE");
			_type.InnerText = "List";
			_inforequesttag.AppendChild(_type);
			XmlElement _request = _inforequest.CreateElement("REQUESTTYPE");
			_request.InnerText = ProductTypeName;
			_inforequesttag.AppendChild(_request);
			XmlElement _items = _inforequest.CreateElement("ITEMS");
			_inforequesttag.AppendChild(_items);
			XmlNodeList _matchingitems = MatchDoc.SelectNodes("//Item[@PercentMatch = \"100\"]");
			if (_matchingitems.Count == 0)
				return null;
			foreach (XmlElement _matchingitem in _matchingitems) {
				XmlElement _item = _inforequest.CreateElement("ITEM");
				_items.AppendChild(_item);
				XmlElement _code = _inforequest.CreateElement("CODE");
				_code.InnerText = _matchingitem.GetAttribute("ItemCode");
				_item.AppendChild(_code);
			}
			return _inforequest;
		}
		/// <summary>
		/// Runs the whole chain: definition, criteria, session answers, matching, info retrieval,
		/// schema. A missing prerequisite logs and returns null. A null reply from a service
		/// throws, which the catch below logs before returning null.
		/// </summary>
		private XmlDataDocument GetMatchingResult() {
			XmlDataDocument _rdoc = null;
			try {
				XmlDocument _defdoc = ProductDef();
				if (_defdoc == null) {
					EventLogger.LogError("DefDoc cannot be loaded.");
					return null;
				}
				// Request.Params holds several values per name; only the first "root" value is
				// used, quoted through XPathLiteral.
				XmlElement _pdef = (XmlElement)_defdoc.SelectSingleNode("//ProductDef[@QuestionRoot = " + XPathLiteral(Request.Params.GetValues("root")[0]) + "]");
				if (_pdef == null)	{
					EventLogger.LogError("Product definition cannot be found.");
					return null;
				}
				Title.Text = _pdef.GetAttribute("SelectionMessage");

				XmlDocument _criteriadoc = LoadCriteria(_pdef.GetAttribute("Criteria"));
				if (_criteriadoc == null) {
					EventLogger.LogError("CriteriaDoc cannot be loaded.");
					return null;
				}
				XmlDocument _answerdoc = (XmlDocument)Session["AnswerDoc"];
				if (_answerdoc == null) {
					EventLogger.LogError("AnswerDoc cannot be loaded.");
					return null;
				}

				XmlDocument _matchingdoc = CreateMatchingDoc(_answerdoc,_criteriadoc);
				// No answer mapped to any criterium, so the user is sent back with retry=1.
				// Response.Redirect ends the request by raising ThreadAbortException, so the
				// return is normally not reached.
				if (!_matchingdoc.DocumentElement.HasChildNodes) {
					Response.Redirect("questionnairepage.aspx?retry=1&root=" + Request.Params.GetValues("root")[0]);
					return null;
				}
				MatchService _matcher = new MatchService();
				string _matchingresult = _matcher.GetMatchingItems(_matchingdoc.OuterXml);
				if (_matchingresult == null)	{
					throw new Exception("Error in matching service");
				}
				// An empty string from the matcher means no matches, while null (checked above)
				// means the service failed.
				if (_matchingresult.Length == 0)	{
					Response.Redirect("questionnairepage.aspx?retry=2&root=" + Request.Params.GetValues("root")[0]);
					return null;
				}
				XmlDocument _matchedlist = new XmlDocument();
				_matchedlist.LoadXml(_matchingresult);
				XmlDocument _infodoc = CreateInfoRequestDoc(_matchedlist,_pdef.GetAttribute("ProductType"),_pdef.GetAttribute("OrderBy"),_pdef.GetAttribute("SortOrder"));
				if (_infodoc == null)	{
					Response.Redirect("questionnairepage.aspx?retry=2&root=" + Request.Params.GetValues("root")[0]);
					return null;
				}
				InfoRetrievalFacade _rfacade = new InfoRetrievalFacade();
				string _inforesult = _rfacade.RetrieveInfo(_infodoc.OuterXml);
				if (_inforesult == null) {
					throw new Exception("Error in info retrieval service");
				}

				// The schema is cached per product type for 12 hours with no file dependency, and
				// is fetched with the same info request as the data.
				string _schema = (string)Cache["Schema_" + _pdef.GetAttribute("ProductType")];
				if (_schema == null) {
					_schema = _rfacade.RetrieveSchema(_infodoc.OuterXml);
					if (_schema == null) {
						throw new Exception("Error in info retrieval service");
					}
					Cache.Add("Schema_" + _pdef.GetAttribute("ProductType"),_schema,null,DateTime.Now.AddHours(12),Cache.NoSlidingExpiration,CacheItemPriority.BelowNormal,null);
				}

				// This empty-result check comes after the schema has been fetched and cached, and
				// it redirects with retry=true.
				if (_inforesult.Length == 0)	{
					Response.Redirect("questionnairepage.aspx?retry=true&root=" + Request.Params.GetValues("root")[0]);
					return null;
				}

				StringReader _sr = new StringReader(_schema);
				_rdoc = new XmlDataDocument();
				// The schema must be loaded into the DataSet before LoadXml, so that the XML is
				// mapped into tables the DataList can bind to.
				_rdoc.DataSet.ReadXmlSchema(_sr);
				_rdoc.LoadXml(_inforesult);
		
				return _rdoc;
			}
			catch (Exception e) {
				EventLogger.LogException(e);
				// Mono does not always raise the ThreadAbortException of Response.Redirect again at the
				// end of this block, so it is raised here.
				if (e is System.Threading.ThreadAbortException)
					throw;
				return null;
			}
		}
		/// <summary>
		/// Binds the result in two horizontal columns. A null result throws, so any failure in
		/// GetMatchingResult surfaces as a page error.
		/// </summary>
		private void FillResultSet() {
			XmlDataDocument _resultset = GetMatchingResult();
			if (_resultset != null) {
				this.Resultset.RepeatDirection = RepeatDirection.Horizontal;
				this.Resultset.RepeatColumns = 2;
				this.Resultset.DataSource = _resultset.DataSet;
				this.Resultset.DataBind();			
			}
			else {
				EventLogger.LogError("Matching result cannot be shown.");
				throw new Exception("Matching result cannot be shown.");
			}
		}

		#endregion
		#region Event handles
 
		/// <summary>
		/// Without a root parameter nothing can be looked up, so the request fails with an
		/// exception.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e) {
			if (Request.Params.GetValues("root") != null)
				FillResultSet();
			else {
				EventLogger.LogError("Root is missing in querystring.");
				throw new Exception("Root is missing in querystring.");
			}
		}
		#endregion
		/// <summary>
		/// Returns the first "root" request value, or an empty string when it is absent.
		/// </summary>
		public string GetRoot() {
			if (Request.Params.GetValues("root") != null)
				return Request.Params.GetValues("root")[0];
			else
				return string.Empty;
		}
	}
}
