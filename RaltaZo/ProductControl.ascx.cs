/*
 * Renders the details of one product identified by the "root" and "id" request parameters into
 * TableProduct. It looks up the product definition for root in the cached ProductDef.xml and loads
 * the Details layout file it names. The product XML comes from the cache, keyed by product type
 * plus id, or from InfoRetrievalFacade with a Detail request. FillTable then turns each Section of
 * the layout into table rows. Any failure is logged and shown as "Product information not
 * available." in Title.
 */
namespace RaltaZo {
	using System;
	using System.Web;
	using System.Xml;
	using System.Web.UI;
	using System.Web.Caching;
	using System.Web.UI.WebControls;
	using RaltaZo.Quarilix.InfoRetrieval.BusinessFacade;

	public abstract class ProductControl : System.Web.UI.UserControl {
		public ProductControl() {
			Init += new System.EventHandler(this.Page_Init);
		}
		#region Methods
		/// <summary>
		/// Quotes a value for XPath: double quotes if it contains none, apostrophes if it contains
		/// none, otherwise a concat() call, so that a"b becomes concat("a", '"', "b").
		/// </summary>
		private static string XPathLiteral(string value) {
			if (value.IndexOf('"') == -1)
				return "\"" + value + "\"";
			if (value.IndexOf('\'') == -1)
				return "'" + value + "'";
			return "concat(\"" + value.Replace("\"", "\", '\"', \"") + "\")";
		}
		/// <summary>
		/// Cached load of ProductDef.xml under "DefDoc", evicted when the file changes; on failure
		/// the exception is logged and null returned.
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
			catch (Exception ex) {
				EventLogger.LogException(ex);
				_defdocument = null;
			}
			return _defdocument;
		}
		/// <summary>
		/// Loads the layout file named by the definition's Details attribute, cached under its
		/// name. The name is appended to the mapped folder with no separator, so it must start with
		/// a backslash.
		/// </summary>
		private XmlDocument LoadDetails(string Filename) {
			XmlDocument _detailsdocument = null;
			try {
				_detailsdocument = (XmlDocument)Cache[Filename];
				if (_detailsdocument == null) {
					_detailsdocument = new XmlDocument();
					_detailsdocument.Load(Context.Server.MapPath(".") + Filename);
					Cache.Add(Filename,_detailsdocument,new CacheDependency(Context.Server.MapPath(".")+ Filename),Cache.NoAbsoluteExpiration,Cache.NoSlidingExpiration,CacheItemPriority.BelowNormal,null);
				}
			}
			catch (Exception ex) {
				EventLogger.LogException(ex);
				_detailsdocument = null;
			}
			return _detailsdocument;
		}
		/// <summary>
		/// Builds a Detail request holding one ITEM whose CODE is the first "id" value. If id is
		/// absent, indexing the null array throws.
		/// </summary>
		private XmlDocument CreateInfoRequestDoc(string ProductTypeName) {
			XmlDocument _inforequest = new XmlDocument();
			XmlElement _inforequesttag = _inforequest.CreateElement("INFOREQUEST");
			_inforequest.AppendChild(_inforequesttag);
			XmlElement _type = _inforequest.CreateElement("TYPE");
			_type.InnerText = "Detail";
			_inforequesttag.AppendChild(_type);
			XmlElement _request = _inforequest.CreateElement("REQUESTTYPE");
			_request.InnerText = ProductTypeName;
			_inforequesttag.AppendChild(_request);
			XmlElement _items = _inforequest.CreateElement("ITEMS");
			_inforequesttag.AppendChild(_items);
			XmlElement _item = _inforequest.CreateElement("ITEM");
			_items.AppendChild(_item);
			XmlElement _code = _inforequest.CreateElement("CODE");
			_code.InnerText = Request.Params.GetValues("id")[0];
			_item.AppendChild(_code);
			return _inforequest;
		}
		/// <summary>
		/// Each generated control copies this control's Visible flag, so a hidden ProductControl
		/// also hides its dynamic content.
		/// </summary>
		private void AddLabelField(string Text, TableCell Container, string ID, string CssClass) {
			Label _label = new Label();
			_label.ID = ID;
			_label.CssClass = CssClass;
			_label.Text = Text;
			_label.Visible = this.Visible;
			Container.Controls.Add(_label);
		}
		private void AddLinkField(string Text, string URL, TableCell Container, string ID) {
			System.Web.UI.WebControls.HyperLink _link = new System.Web.UI.WebControls.HyperLink();
			_link.ID = ID;
			_link.Text = Text;
			_link.NavigateUrl = URL;
			_link.Visible = this.Visible;
			Container.Controls.Add(_link);
		}
		private void AddImageField(string Text, string URL, TableCell Container, string ID) {
			Image _image = new Image();
			_image.ID = ID;
			_image.ToolTip = Text;
			_image.ImageUrl = URL;
			_image.Visible = this.Visible;
			Container.Controls.Add(_image);
		}
		/// <summary>
		/// Each Section adds a two-column header row. Single sections add one row per matching
		/// product element for each Field, with the caption shown only on a field's first row; for
		/// example, two Color elements give Label_0 beside Content_0, then an empty caption beside
		/// Content_1. List sections render the root element's children as a nested table. A header
		/// with nothing under it is removed again. _rowcount keeps the generated IDs unique. The
		/// method always returns true or throws.
		/// </summary>
		private bool FillTable(XmlDocument DetailsDoc,XmlDocument ProductDoc) {
			int _rowcount = 0;
			XmlNodeList _sections = DetailsDoc.SelectNodes("//Section");
			foreach (XmlElement _section in _sections) {
				TableRow _header = new TableRow();
				TableCell _headercell = new TableCell();
				_headercell.VerticalAlign = VerticalAlign.Bottom;
				_headercell.CssClass = "HeaderRow";
				_headercell.Text = _section.GetAttribute("Description");
				_headercell.ColumnSpan = 2;
				_header.Cells.Add(_headercell);
				this.TableProduct.Rows.Add(_header);
				switch (_section.GetAttribute("type")) {
					case "Single":
					bool _headernotused = true;
					XmlNodeList _fields = _section.SelectNodes("Field");
					foreach (XmlElement _field in _fields) {
						bool _first = true;
						// A field's Code is matched as an element name anywhere in the product
						// document.
						XmlNodeList _products = ProductDoc.SelectNodes("//" + _field.GetAttribute("Code"));
						foreach (XmlElement _product in _products) {
							_headernotused = false;
							TableRow _row = new TableRow();
							TableCell _captioncell = new TableCell();
							_captioncell.CssClass = "CaptionCell";
							if (_first) {
								AddLabelField(_field.GetAttribute("Label"),_captioncell,"Label_" + _rowcount.ToString(),"Caption");
								_first = false;
							}
							_row.Cells.Add(_captioncell);
							TableCell _productcell = new TableCell();
							_productcell.CssClass = "ValueCell";
							// An unrecognised Control value leaves the value cell empty while
							// still adding the row.
							switch (_field.GetAttribute("Control")) {
								case "Label":
									AddLabelField(_product.InnerText,_productcell,"Content_" + _rowcount.ToString(),"Value");
									break;
								case "Link":
									AddLinkField(_field.GetAttribute("Caption"),_product.InnerText,_productcell,"Content_" + _rowcount.ToString());
									break;
								case "Image":
									AddImageField(_field.GetAttribute("Tooltip"),_product.InnerText,_productcell,"Content_" + _rowcount.ToString());
									break;
							}
							_row.Cells.Add(_productcell);
							this.TableProduct.Rows.Add(_row);
							_rowcount++;
						}
					}
					if (_headernotused)
						this.TableProduct.Rows.Remove(_header);
					break;
					case "List":
					TableRow _rowlist = new TableRow();
					TableCell _cell = new TableCell();
					_cell.ColumnSpan = 2;
					XmlNode _rootnode = ProductDoc.SelectSingleNode("//" + _section.GetAttribute("root"));
					if (_rootnode != null) {
						XmlNodeList _childnodes = _rootnode.SelectNodes(_section.GetAttribute("elementname"));
						if (_childnodes.Count > 0) {
							Table _listtable = new Table();
							_listtable.CssClass = "ListTable";
							_cell.Controls.Add(_listtable);
							XmlNodeList _listfields = _section.SelectNodes("Field");
							TableRow _headerrow = new TableRow();
							_headerrow.CssClass = "ListHeader";
							foreach (XmlElement _field in _listfields) {
								TableCell _fieldcell = new TableCell();
								_fieldcell.Text = _field.GetAttribute("Label");
								_headerrow.Cells.Add(_fieldcell);
							}
							_listtable.Rows.Add(_headerrow);
							foreach (XmlElement _productnode in _childnodes) {
								TableRow _listrow = new TableRow();
								_listrow.CssClass = "ListValue";
								foreach (XmlElement _field in _listfields) {
									TableCell _productcell = new TableCell();
									// In List sections the field Code is a path relative to each
									// child element, not to the whole document.
									XmlNode _node = _productnode.SelectSingleNode(_field.GetAttribute("Code"));
									_productcell.Text = _node.InnerText;
									_listrow.Cells.Add(_productcell);
								}
								_listtable.Rows.Add(_listrow);
							}
							_rowlist.Cells.Add(_cell);
							this.TableProduct.Rows.Add(_rowlist);
							_rowcount++;
						}
						else
						{
							this.TableProduct.Rows.Remove(_header);
							_rowcount++;
						}
					}
					else
					{
						this.TableProduct.Rows.Remove(_header);
						_rowcount++;
					}
					break;
					// An unknown section type aborts the whole table, and CreateProductDetails
					// catches this and returns false.
					default:
					throw new Exception("Wrong section type in productControl");
				}	
			}
			return true;
		}
		/// <summary>
		/// Gathers the definition, the layout and the product XML, then fills the table. Every
		/// exception is logged and reported as false.
		/// </summary>
		private bool CreateProductDetails() {
			try {
				XmlDocument _defdoc = ProductDef();
				if (_defdoc == null) {
					EventLogger.LogError("DefDoc cannot be loaded.");
					return false;
				}
				XmlElement _pdef = (XmlElement)_defdoc.SelectSingleNode("//ProductDef[@QuestionRoot = " + XPathLiteral(Request.Params.GetValues("root")[0]) + "]");
				if (_pdef == null)	{
					EventLogger.LogError("Product definition cannot be found.");
					return false;
				}
				XmlDocument _detailsdoc = LoadDetails(_pdef.GetAttribute("Details"));
				if (_detailsdoc == null) {
					EventLogger.LogError("DetailsDoc cannot be loaded.");
					return false;
				}
				// Product XML is cached under product type concatenated with id, with a 5-minute
				// sliding expiry and low priority.
				XmlDocument _proddoc = (XmlDocument)Cache[_pdef.GetAttribute("ProductType") + Request.Params.GetValues("id")[0]];
				if (_proddoc == null) {
					XmlDocument _infodoc = CreateInfoRequestDoc(_pdef.GetAttribute("ProductType"));
					InfoRetrievalFacade _rfacade = new InfoRetrievalFacade();
					string _inforesult = _rfacade.RetrieveInfo(_infodoc.OuterXml);
					if (_inforesult == null) {
						throw new Exception("Error in info retrieval service");
					}
					_proddoc = new XmlDocument();
					_proddoc.LoadXml(_inforesult);
					Cache.Add(_pdef.GetAttribute("ProductType") + Request.Params.GetValues("id")[0],_proddoc,null,Cache.NoAbsoluteExpiration,new System.TimeSpan(0,5,0),CacheItemPriority.Low,null);
				}
				// The title is taken from the first Title element anywhere in ProductDef.xml, not
				// from the selected definition.
				XmlNode _title = _defdoc.SelectSingleNode("//Title");
				if (_title != null)
					Title.Text = _title.InnerText;
				return FillTable(_detailsdoc, _proddoc);
			}
			catch (Exception e) {
				EventLogger.LogException(e);
				return false;
			}
		}
		#endregion
		#region Event handles
 
		/// <summary>
		/// A missing id only logs a warning here. CreateProductDetails then throws on the null id
		/// array, returns false and sets the same message.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e) {
			if (Request.Params.GetValues("id") == null) {
				Title.Text = "Product information not available.";
				EventLogger.LogWarning("Product details request without id parameter.");
			}
			if (!CreateProductDetails())
				Title.Text = "Product information not available.";
		}
 
		#endregion

		#region Web Form Designer generated code
		private void Page_Init(object sender, System.EventArgs e) {
			InitializeComponent();
		}
		private void InitializeComponent() {    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		protected Label Title;
		protected Table TableProduct;
		#endregion
	}
}
