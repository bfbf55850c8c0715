/*
 * Builds one page of a questionnaire as server controls from question XML fetched through the
 * Facade. On submit it turns the posted values into answer XML, sends that back through the Facade
 * and also keeps it in session. Page_Load reads the root and page from the request, loads the
 * page's questions (or reuses a copy cached for one minute) and rebuilds the question table on
 * every request, so posted values reach the dynamically added inputs before ContinueButton_Click
 * runs. Each input's ID starts with JQF and ends with the question id, and FillAnswers finds
 * answers by that naming alone. A fresh UserAnswers document goes to the service on each submit,
 * while a cumulative Answers document in session also pre-fills inputs when a page is shown again.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.Caching;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Xml;
using RaltaZo.Quarilix.Questionnaire.BusinessFacade;

namespace RaltaZo
{
	/// <summary>
	///		Renders a page of questionnaire questions and stores the answers.
	/// </summary>
	public class QuestionControl : System.Web.UI.UserControl
	{
		/// <summary>
		/// Title receives the GroupName from SetTitle; TableQuestion and TableValidationSummary
		/// receive the rows built in Page_Load.
		/// </summary>
		protected System.Web.UI.WebControls.Label Title;
		protected System.Web.UI.WebControls.Label MessageLabel;
		protected System.Web.UI.WebControls.Table TableValidationSummary;
		protected System.Web.UI.WebControls.Table TableQuestion;
		/// <summary>
		/// GetQuestionInfo sets its text from the product definition and makes it visible when a
		/// retry value other than 0 is given.
		/// </summary>
		protected System.Web.UI.WebControls.Label LabelRetry;

		/// <summary>
		/// Questions of the current page, read by SetTitle, CreateQuestionTable and the dropdown
		/// lookup in FillAnswers; GetQuestionInfo sets it and must run before any of them.
		/// </summary>
		private XmlDocument QuestionsDoc = null;
		/// <summary>
		/// Built fresh on each submit with root UserAnswers and sent to the service; its nodes
		/// carry a UserId and never MinAnswer or MaxAnswer.
		/// </summary>
		private XmlDocument AnswerDoc = null;
		/// <summary>
		/// Cumulative answers across pages, with root Answers, read from and written back to
		/// Session["AnswerDoc"]; range questions keep MinAnswer and MaxAnswer here.
		/// </summary>
		private XmlDocument SessionAnswerDoc = null;

		/// <summary>
		/// Current page id: empty on entry at a root, then the root id from the service, and after
		/// StoreAnswers the next page id, where empty means the questionnaire is finished.
		/// </summary>
		private string QuestionPage = null;
		/// <summary>
		/// Taken from the root query parameter; part of the cache key, used to find the product
		/// definition and passed on in every redirect.
		/// </summary>
		private string QuestionRoot = null;

		/// <summary>
		/// Every answer input ID starts with this, including the JQF1, JQF2, JQF0, JQF1 radio and
		/// JQFNOSEL forms; FillAnswers treats any control with such an ID as an answer and recurses
		/// into all others.
		/// </summary>
		private const string InputPrefix = "JQF";
		/// <summary>
		/// Joins root and page in the cache key, e.g. root A and page 5 give AJQC5.
		/// </summary>
		private const string CacheIdentifier = "JQC";
		/// <summary>
		/// Value of the dropdown's no-selection item; FillAnswers deletes the stored session answer
		/// when it is chosen.
		/// </summary>
		private const string EmptyValue = "**EMPTY**";
		/// <summary>
		/// Text a failing validator shows in place; its full message goes to the validation summary
		/// instead.
		/// </summary>
		private const string ErrorIndicator = "#";
		private const string NoSelection = "No Selection";

		/// <summary>
		/// Compared with each question's TypeId attribute; Text has no case of its own and, like
		/// any unlisted number, falls to the plain text field.
		/// </summary>
		private enum FieldType
		{
			Text = 1,
			Numeric = 2,
			Select = 3,
			NumericBigger = 4,
			NumericBetween = 5,
			NumericSmaller = 6,
			Date = 7,
			DateBigger = 8,
			DateBetween = 9,
			DateSmaller = 10,
			SelectRange = 11
		};

		/// <summary>
		/// Passed to CreateAnswerNode: the service form adds UserId, the session form keeps
		/// MinAnswer and MaxAnswer.
		/// </summary>
		const byte ServiceDocType = 0;
		const byte SessionDocType = 1;

		/// <summary>
		/// Hooks Init so that InitializeComponent registers Page_Load before the Load event is
		/// raised.
		/// </summary>
		public QuestionControl()
		{
			Init += new EventHandler(Page_Init);
		}

		protected void Page_Init(object sender, EventArgs e)
		{
			InitializeComponent();
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// Returns the parsed ProductDef.xml from the page's folder, cached under DefDoc with a
		/// file dependency so that editing the file drops the cached copy. Any load or cache
		/// failure is swallowed and yields null.
		/// </summary>
		private XmlDocument ProductDef()
		{
			XmlDocument defDoc = null;

			try 
			{
				defDoc = (XmlDocument) Cache["DefDoc"];

				if (defDoc == null)
				{
					defDoc = new XmlDocument();
					defDoc.Load((this.Context.Server.MapPath(".") + "\\ProductDef.xml"));
					Cache.Add("DefDoc", defDoc, new CacheDependency(this.Context.Server.MapPath(".") + "\\ProductDef.xml"),
						System.Web.Caching.Cache.NoAbsoluteExpiration, System.Web.Caching.Cache.NoSlidingExpiration,
						CacheItemPriority.BelowNormal, null);
				}
			}
			catch
			{
				defDoc = null;
			}

			return defDoc;
		}

		/// <summary>
		/// Fills QuestionsDoc for QuestionRoot and QuestionPage. On a cache miss with an empty page
		/// it asks the service for the root page id and reads the retry parameter: absent or 0
		/// clears the session answers, 1 or 2 shows the matching product message. The lookup key
		/// for an empty page never equals the key added later, which uses the resolved id, so this
		/// branch runs on every root entry. The second call from ContinueButton_Click skips it
		/// because QuestionPage then holds the id.
		/// </summary>
		private void GetQuestionInfo()
		{
			try
			{
				QuestionsDoc = (XmlDocument) Cache[QuestionRoot + CacheIdentifier + QuestionPage];

				//Only reload when not found in cache
				if (QuestionsDoc == null)
				{
					Facade facade;
					
					facade = new Facade();
					
					if (QuestionPage == string.Empty)
					{
						QuestionPage = facade.GetRootId(QuestionRoot);
	
						if (Request.Params.GetValues("retry")!=null)
						{
							// Any value other than 0 keeps the stored answers, so the user's
							// earlier choices pre-fill the page.
							if (Request.Params.GetValues("retry")[0]=="0")
								Session["AnswerDoc"] = null;
							else
							{
								XmlDocument parsedDef = ProductDef();
								XmlElement node = null;
								foreach (XmlElement def in parsedDef.SelectNodes("//ProductDef"))
								{
									// Takes the first ProductDef element whose QuestionRoot
									// attribute equals the current root, a null root counting as
									// empty.
									if (def.HasAttribute("QuestionRoot") && def.GetAttribute("QuestionRoot") == (QuestionRoot == null ? string.Empty : QuestionRoot))
									{
										node = def;
										break;
									}
								}

								if (node ==null)
									EventLogger.LogError("Product definition cannot be found.");
								else
								{
									switch(Request.Params.GetValues("retry")[0])
									{
										case "1":
											this.LabelRetry.Text = node.GetAttribute("NoCriteriaMessage");
											break;

										case "2":
											this.LabelRetry.Text = node.GetAttribute("NoSelectionMessage");
											break;
									}
								
									// Shown for any retry value other than 0 once the definition
									// is found; a value other than 1 or 2 leaves the label's
									// existing text.
									this.LabelRetry.Visible = true;
								}
							}
						}
						else
							Session["AnswerDoc"] = null;
					}

					QuestionsDoc = new XmlDocument();
					QuestionsDoc.LoadXml(facade.GetQuestions(QuestionPage));
					EventLogger.LogInformation("Questions retrieved from the questionnaire server: " + QuestionRoot + CacheIdentifier + QuestionPage);

					// Absolute one-minute expiry with no dependency; Cache.Add leaves an entry in
					// place if another request already added the same key.
					Cache.Add(QuestionRoot + CacheIdentifier + QuestionPage, QuestionsDoc, null, System.DateTime.Now.AddMinutes(1), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.BelowNormal, null);
				}
			}
			catch (Exception ex)
			{
				EventLogger.LogException(ex);
				throw ex;
			}
		}

		/// <summary>
		/// Type check: a non-empty input passes only if it parses as VType; CompareValidator skips
		/// empty inputs.
		/// </summary>
		private void AddDataTypeValidator(XmlElement Question, TableCell Container, string ID, System.Web.UI.WebControls.ValidationDataType VType)
		{
			CompareValidator Validator;
			Validator=new CompareValidator();
			Validator.Type = VType;
			Validator.ControlToValidate = ID;
			Validator.Display = ValidatorDisplay.Dynamic;
			Validator.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' has an invalid format.";
			Validator.Text = ErrorIndicator;
			Validator.Operator = ValidationCompareOperator.DataTypeCheck;

			Container.Controls.Add(Validator);
		}

		/// <summary>
		/// Requires the first box's value to be less than or equal to the second's, compared as
		/// VType; e.g. 5 and 3 fails, 3 and 3 passes. An empty box skips the check.
		/// </summary>
		private void AddBetweenValidator(XmlElement Question, TableCell Container, string ID1, string ID2, System.Web.UI.WebControls.ValidationDataType VType)
		{
			CompareValidator Validator;
			Validator=new CompareValidator();
			Validator.Type = VType;
			Validator.ControlToValidate = ID1;
			Validator.Display = ValidatorDisplay.Dynamic;
			Validator.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' has an invalid range.";
			Validator.Text = ErrorIndicator;
			Validator.ControlToCompare = ID2;
			Validator.Operator = ValidationCompareOperator.LessThanEqual;

			Container.Controls.Add(Validator);
		}

		/// <summary>
		/// Adds a RequiredFieldValidator when Required is exactly "true", plus bound checks from
		/// MinValue and MaxValue; a missing attribute reads as an empty string and means no bound.
		/// </summary>
		private void AddOtherValidators(XmlElement Question, TableCell Container, string ID, System.Web.UI.WebControls.ValidationDataType VType) 
		{
			RequiredFieldValidator Validator;
			
			if (Question.GetAttribute("Required") == "true")
			{
				Validator=new RequiredFieldValidator();
				Validator.ControlToValidate = ID;
				Validator.Display = ValidatorDisplay.Dynamic;
				Validator.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' is mandatory.";
				Validator.Text = ErrorIndicator;

				Container.Controls.Add(Validator);	
			}

			// With both bounds the range is inclusive, so MinValue 0 and MaxValue 10 accept 0 and
			// 10. With only one bound the checks below are strict, so MinValue 0 alone rejects 0.
			if ((Question.GetAttribute("MinValue") != "")  && (Question.GetAttribute("MaxValue") != ""))
			{	
				RangeValidator RangeV;

				RangeV=new RangeValidator();
				RangeV.ControlToValidate = ID;
				RangeV.Display = ValidatorDisplay.Dynamic;
				RangeV.MinimumValue = Question.GetAttribute("MinValue");
				RangeV.MaximumValue = Question.GetAttribute("MaxValue");
				RangeV.Type = VType;
				RangeV.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' must be between " + RangeV.MinimumValue + " and " + RangeV.MaximumValue + ".";
				RangeV.Text = ErrorIndicator;

				Container.Controls.Add(RangeV);	
			}
			else
			{
				//Add min value check
				if (Question.GetAttribute("MinValue") != "")
				{
					CompareValidator MinValidator;

					MinValidator = new CompareValidator();
					MinValidator.Type = VType;
					MinValidator.ControlToValidate = ID;
					MinValidator.Display = ValidatorDisplay.Dynamic;
					MinValidator.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' must be > " + Question.GetAttribute("MinValue") + ".";
					MinValidator.Text = ErrorIndicator;
					MinValidator.ValueToCompare = Question.GetAttribute("MinValue");
					MinValidator.Operator = ValidationCompareOperator.GreaterThan;

					Container.Controls.Add(MinValidator);	
				}

				//Add max value check
				if (Question.GetAttribute("MaxValue") != "")
				{
					CompareValidator MaxValidator;

					MaxValidator = new CompareValidator();
					MaxValidator.Type = VType;
					MaxValidator.ControlToValidate = ID;
					MaxValidator.Display = ValidatorDisplay.Dynamic;
					MaxValidator.ErrorMessage = "Field '" + Question.GetAttribute("Question") + "' must be < " + Question.GetAttribute("MaxValue") + ".";
					MaxValidator.Text = ErrorIndicator;
					MaxValidator.ValueToCompare = Question.GetAttribute("MaxValue");
					MaxValidator.Operator = ValidationCompareOperator.LessThan;

					Container.Controls.Add(MaxValidator);	
				}
			}
		}

		private void AddLabelField(XmlElement Question, TableCell Container, string ID) 
		{
			Label LabelControl;

			LabelControl = new Label();
			LabelControl.ID = ID;
			LabelControl.CssClass = "Caption";
			LabelControl.Text = Question.GetAttribute("Question");

			Container.Controls.Add(LabelControl);
		}

		/// <summary>
		/// Used for the " - " separator between range boxes; its visibility is copied from this
		/// user control's own Visible property.
		/// </summary>
		private void AddLabelField(string Text, TableCell Container, string ID) 
		{
			Label LabelControl;

			LabelControl = new Label();
			LabelControl.ID = ID;
			LabelControl.CssClass = "Caption";
			LabelControl.Text = Text;
			LabelControl.Visible = Visible;

			Container.Controls.Add(LabelControl);
		}

		/// <summary>
		/// The box starts with the stored answer. MaxLength and Columns come from the question when
		/// present and go through Convert.ToInt16, so they must be integers no larger than 32767.
		/// </summary>
		private void AddTextField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			TextBox TextControl;

			TextControl = new TextBox();
			TextControl.ID = ID;
			TextControl.CssClass = "Control";
			TextControl.Text = DefaultValue;
			if (Question.GetAttribute("MaxLength") != "") TextControl.MaxLength = System.Convert.ToInt16(Question.GetAttribute("MaxLength"));
			if (Question.GetAttribute("Columns") != "") TextControl.Columns = System.Convert.ToInt16(Question.GetAttribute("Columns"));

			Container.Controls.Add(TextControl);

			AddDataTypeValidator(Question, Container, ID, ValidationDataType.String);
			AddOtherValidators(Question, Container, ID, ValidationDataType.String);
		}

		/// <summary>
		/// Same layout as AddTextField; the type check and bound comparisons use Integer.
		/// </summary>
		private void AddIntegerField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			TextBox TextControl;

			TextControl = new TextBox();
			TextControl.ID = ID;
			TextControl.CssClass = "Control";
			TextControl.Text = DefaultValue;
			if (Question.GetAttribute("MaxLength") != "") TextControl.MaxLength = System.Convert.ToInt16(Question.GetAttribute("MaxLength"));
			if (Question.GetAttribute("Columns") != "") TextControl.Columns = System.Convert.ToInt16(Question.GetAttribute("Columns"));
			Container.Controls.Add(TextControl);

			AddDataTypeValidator(Question, Container, ID, ValidationDataType.Integer);
			AddOtherValidators(Question, Container, ID, ValidationDataType.Integer);
		}

		/// <summary>
		/// Same layout as AddTextField; the type check and bound comparisons use Currency.
		/// </summary>
		private void AddCurrencyField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			TextBox TextControl;

			TextControl = new TextBox();
			TextControl.ID = ID;
			TextControl.CssClass = "Control";
			TextControl.Text = DefaultValue;
			if (Question.GetAttribute("MaxLength") != "") TextControl.MaxLength = System.Convert.ToInt16(Question.GetAttribute("MaxLength"));
			if (Question.GetAttribute("Columns") != "") TextControl.Columns = System.Convert.ToInt16(Question.GetAttribute("Columns"));
			Container.Controls.Add(TextControl);

			AddDataTypeValidator(Question, Container, ID, ValidationDataType.Currency);
			AddOtherValidators(Question, Container, ID, ValidationDataType.Currency);
		}

		/// <summary>
		/// Used by every date question type; the type check and bound comparisons use Date.
		/// </summary>
		private void AddDateField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			TextBox TextControl;

			TextControl = new TextBox();
			TextControl.ID = ID;
			TextControl.CssClass = "Control";
			TextControl.Text = DefaultValue;
			if (Question.GetAttribute("MaxLength") != "") TextControl.MaxLength = System.Convert.ToInt16(Question.GetAttribute("MaxLength"));
			if (Question.GetAttribute("Columns") != "") TextControl.Columns = System.Convert.ToInt16(Question.GetAttribute("Columns"));
			Container.Controls.Add(TextControl);

			AddDataTypeValidator(Question, Container, ID, ValidationDataType.Date);
			AddOtherValidators(Question, Container, ID, ValidationDataType.Date);
		}

		/// <summary>
		/// Used by every numeric question type; the type check and bound comparisons use Double.
		/// </summary>
		private void AddDoubleField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			TextBox TextControl;

			TextControl = new TextBox();
			TextControl.ID = ID;
			TextControl.CssClass = "Control";
			TextControl.Text = DefaultValue;
			if (Question.GetAttribute("MaxLength") != "") TextControl.MaxLength = System.Convert.ToInt16(Question.GetAttribute("MaxLength"));
			if (Question.GetAttribute("Columns") != "") TextControl.Columns = System.Convert.ToInt16(Question.GetAttribute("Columns"));
			Container.Controls.Add(TextControl);

			AddDataTypeValidator(Question, Container, ID, ValidationDataType.Double);
			AddOtherValidators(Question, Container, ID, ValidationDataType.Double);
		}

		/// <summary>
		/// Lists a leading No Selection item with EmptyValue, then one item per Answer element with
		/// the answer as text and its Id as value. The stored default is answer text, so
		/// preselection matches on Text, not on the Id.
		/// </summary>
		private void AddDropDownListField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			XmlNodeList Answers = Question.SelectNodes("Answer");

			DropDownList DropDownListControl;

			DropDownListControl = new DropDownList();
			DropDownListControl.ID = ID;

			DropDownListControl.CssClass = "Control";

			ListItem EmptyItem = new ListItem();
			EmptyItem.Text = NoSelection;
			EmptyItem.Value = EmptyValue;
			DropDownListControl.Items.Add(EmptyItem);
			for (int i = 0; i < Answers.Count; i ++)
			{
				XmlElement Answer = (XmlElement) Answers.Item(i);
				ListItem Item = new ListItem();
				if (DefaultValue == Answer.GetAttribute("Answer")) Item.Selected = true;
				Item.Text =  Answer.GetAttribute("Answer");
				Item.Value =  Answer.GetAttribute("Id");
				DropDownListControl.Items.Add(Item);
			}

			Container.Controls.Add(DropDownListControl);
		}

		/// <summary>
		/// One-answer form: checked means that answer is chosen; only the first Answer element is
		/// read.
		/// </summary>
		private void AddCheckBoxField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			XmlNodeList Answers = Question.SelectNodes("Answer");

			XmlElement Answer = (XmlElement)Answers.Item(0);

			CheckBox CheckBoxControl;

			CheckBoxControl = new CheckBox();
			CheckBoxControl.ID = ID;
			CheckBoxControl.CssClass = "TextOnlyControl";
			if (DefaultValue == Answer.GetAttribute("Answer")) CheckBoxControl.Checked = true;
			CheckBoxControl.Text = Answer.GetAttribute("Answer");

			Container.Controls.Add(CheckBoxControl);
		}

		/// <summary>
		/// Two-answer form: all buttons share GroupName ID so only one can be checked, and their
		/// IDs keep the question id after the first underscore so FillAnswers can recover it. For
		/// ID JQF_42 they are JQF0_42, JQF1_42 and JQFNOSEL_42.
		/// </summary>
		private void AddRadioButtonField(XmlElement Question, TableCell Container, string ID, string DefaultValue) 
		{
			XmlNodeList Answers = Question.SelectNodes("Answer");

			for (int i = 0; i < Answers.Count; i ++)
			{
				XmlElement Answer = (XmlElement) Answers.Item(i);

				System.Web.UI.WebControls.RadioButton RadioButtonControl;

				RadioButtonControl = new RadioButton();
				RadioButtonControl.Text = Answer.GetAttribute("Answer");
				RadioButtonControl.ID = InputPrefix + System.Convert.ToString(i) + "_" + ID.Remove(0,ID.IndexOf("_")+1);
				RadioButtonControl.CssClass = "TextOnlyControl";
				if (DefaultValue == Answer.GetAttribute("Answer")) RadioButtonControl.Checked = true;
				RadioButtonControl.GroupName = ID;

				Container.Controls.Add(RadioButtonControl);
			}

			System.Web.UI.WebControls.RadioButton NoSelectionControl;

			NoSelectionControl = new RadioButton();
			NoSelectionControl.Text = NoSelection;
			NoSelectionControl.ID = "JQFNOSEL" + "_" + ID.Remove(0,ID.IndexOf("_")+1);
			NoSelectionControl.CssClass = "TextOnlyControl";
			// No Selection starts checked when no answer is stored.
			if (DefaultValue.Length == 0) NoSelectionControl.Checked = true;
			NoSelectionControl.GroupName = ID;

			Container.Controls.Add(NoSelectionControl);
		}

		/// <summary>
		/// OnlyDropDown forces a list; otherwise one answer gives a checkbox, two give radio
		/// buttons, and zero or three or more give a dropdown.
		/// </summary>
		private void AddSelectField(XmlElement Question, TableCell Container, string ID, bool OnlyDropDown, string DefaultValue) 
		{
			XmlNodeList Answers = Question.SelectNodes("Answer");

			if (OnlyDropDown == true)
				AddDropDownListField(Question, Container, ID, DefaultValue);
			else
				switch(Answers.Count)
				{
					case 1:
						AddCheckBoxField(Question, Container, ID, DefaultValue);
						break;
					case 2:
						AddRadioButtonField(Question, Container, ID, DefaultValue);
						break;
					default:
						AddDropDownListField(Question, Container, ID, DefaultValue);
						break;
				}
		}

		/// <summary>
		/// Title comes from the GroupName of the first Groups element, so the questions document
		/// must contain one; otherwise Group is null here.
		/// </summary>
		private void SetTitle()
		{
			XmlNodeList GroupList = QuestionsDoc.SelectNodes("//Groups");

			XmlElement Group = (XmlElement)GroupList.Item(0);

			Title.Text = Group.GetAttribute("GroupName");
		}

		/// <summary>
		/// Builds one row per Question element, with a caption cell and a value cell whose inputs
		/// follow FieldType, and stored session answers as defaults. Runs on every request,
		/// including postbacks, so the inputs exist with the same IDs when posted data and the
		/// Continue click are processed.
		/// </summary>
		private void CreateQuestionTable()
		{
			XmlDocument StoredAnswerDoc;

			StoredAnswerDoc = (XmlDocument) Session["AnswerDoc"];

			XmlNodeList Questions =	QuestionsDoc.SelectNodes("//Question");

			foreach (XmlElement Question in Questions)
			{
				TableRow QuestionRow;
				QuestionRow = new TableRow();
					string DefaultValue = string.Empty;
					string DefaultMinValue = string.Empty;
					string DefaultMaxValue = string.Empty;

					TableCell CaptionCell;
					CaptionCell = new TableCell();
					CaptionCell.CssClass = "CaptionCell";
					AddLabelField(Question, CaptionCell, "Label_" + Question.GetAttribute("Id"));
					QuestionRow.Cells.Add(CaptionCell);

					// Range types take their defaults from MinAnswer and MaxAnswer, all others
					// from Answer.
					if (StoredAnswerDoc != null)
					{
						XmlElement Answer = (XmlElement) StoredAnswerDoc.SelectSingleNode("//UserAnswer[@QuestionId = \"" + Question.GetAttribute("Id") + "\"]");
						if (Answer != null) 
						{
							DefaultValue = Answer.GetAttribute("Answer");
							DefaultMinValue = Answer.GetAttribute("MinAnswer");
							DefaultMaxValue = Answer.GetAttribute("MaxAnswer");
						}
					}

					TableCell ValueCell;
					ValueCell = new TableCell();
					ValueCell.CssClass = "ValueCell";

					// TypeId must parse as a 16-bit integer; a missing attribute is an empty
					// string and makes Convert.ToInt16 throw.
					switch(Convert.ToInt16(Question.GetAttribute("TypeId")))
					{
						case (int)FieldType.Numeric :
							AddDoubleField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						case (int)FieldType.Select :
							AddSelectField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), false, DefaultValue);
							break;
						case (int)FieldType.SelectRange :
							AddSelectField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), true, DefaultValue);
							break;
						case (int)FieldType.NumericBigger :
							AddDoubleField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						// Range question: two boxes, e.g. JQF1_7 and JQF2_7 for question 7, each
						// with its own type, required and bound validators, plus a between check
						// keeping the lower value not above the upper. FillAnswers relies on JQF1
						// preceding JQF2 in this cell.
						case (int)FieldType.NumericBetween :
							AddDoubleField(Question, ValueCell, "JQF1"+ "_" + Question.GetAttribute("Id"), DefaultMinValue);
							AddLabelField( " - ", ValueCell, "Smaller"+ "_" + Question.GetAttribute("Id"));
							AddDoubleField(Question, ValueCell, "JQF2"+ "_" + Question.GetAttribute("Id"), DefaultMaxValue);
							AddBetweenValidator(Question, ValueCell, "JQF1"+ "_" + Question.GetAttribute("Id"), "JQF2"+ "_" + Question.GetAttribute("Id"), ValidationDataType.Double);
							break;
						case (int)FieldType.NumericSmaller :
							AddDoubleField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						case (int)FieldType.Date :
							AddDateField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						case (int)FieldType.DateBigger :
							AddDateField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						case (int)FieldType.DateBetween :
							AddDateField(Question, ValueCell, "JQF1"+ "_" + Question.GetAttribute("Id"), DefaultMinValue);
							AddLabelField( " - ", ValueCell, "Smaller"+ "_" + Question.GetAttribute("Id"));
							AddDateField(Question, ValueCell, "JQF2"+ "_" + Question.GetAttribute("Id"), DefaultMaxValue);
							AddBetweenValidator(Question, ValueCell, "JQF1"+ "_" + Question.GetAttribute("Id"), "JQF2"+ "_" + Question.GetAttribute("Id"), ValidationDataType.Date);
							break;
						case (int)FieldType.DateSmaller :
							AddDateField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
						// Covers Text and any TypeId not listed above.
						default :
							AddTextField(Question, ValueCell, InputPrefix + "_" + Question.GetAttribute("Id"), DefaultValue);
							break;
					}
					QuestionRow.Cells.Add(ValueCell);

				TableQuestion.Rows.Add(QuestionRow);
			}

			TableRow ButtonRow;
			ButtonRow = new TableRow();

				TableCell BackCell;
				BackCell = new TableCell();
				// Back button only on pages reached by page id, not on the first page of a root;
				// it uses browser history and posts nothing.
				if (Request.Params.GetValues("page")!=null) 
				{
					BackCell.HorizontalAlign = HorizontalAlign.Left;
					BackCell.Text = "<IMG class='BackButton' onclick='javascript:window.history.back();' src='Images\\Previous.jpg' border='0' title='Select this button to go back' />";
				}
				ButtonRow.Cells.Add(BackCell);

				TableCell ContinueCell;
				ContinueCell = new TableCell();
				ContinueCell.HorizontalAlign = HorizontalAlign.Right;

					ImageButton ContinueButton;
					ContinueButton = new ImageButton();
					// The ID Next does not start with JQF, so FillAnswers never reads this button
					// as an answer.
					ContinueButton.ID = "Next";
					ContinueButton.ToolTip = "Select this button to continue in the selection process";
					ContinueButton.ImageUrl = "Images\\Next.jpg";
					ContinueButton.Click += new ImageClickEventHandler(ContinueButton_Click);
					ContinueCell.Controls.Add(ContinueButton);
				ButtonRow.Cells.Add(ContinueCell);
			TableQuestion.Rows.Add(ButtonRow);
		}


		/// <summary>
		/// The summary lists the ErrorMessage of each failing validator on the page as bullets,
		/// while the validators themselves show only ErrorIndicator.
		/// </summary>
		private void CreateValidationSummaryTable()
		{
			TableRow ValidationSummaryRow;
			ValidationSummaryRow = new TableRow();

			TableCell ValidationSummaryCell;
			ValidationSummaryCell = new TableCell();

			ValidationSummary Summary;
			Summary = new ValidationSummary();
			Summary.DisplayMode = ValidationSummaryDisplayMode.BulletList;
			Summary.HeaderText="The following issues need your attention before we can continue:";

			ValidationSummaryCell.Controls.Add(Summary);
			ValidationSummaryRow.Cells.Add(ValidationSummaryCell);
			
			TableValidationSummary.Rows.Add(ValidationSummaryRow);
		}

		/// <summary>
		/// Sends AnswerDoc for the current page to the service and replaces QuestionPage with the
		/// id it returns, which ContinueButton_Click then redirects to. Exceptions are logged and
		/// rethrown.
		/// </summary>
		private void StoreAnswers()
		{
			try
			{
				Facade facade;
					
				facade = new Facade();

				QuestionPage = facade.StoreAnswers(QuestionPage, AnswerDoc.OuterXml);
			}
			catch (Exception ex)
			{
				EventLogger.LogException(ex);
				throw ex;
			}
		}

		/// <summary>
		/// Needs QuestionsDoc loaded, since FillAnswers looks up dropdown answers in it. Reuses the
		/// session Answers document or starts one, fills both documents from the posted controls
		/// and saves the session one back.
		/// </summary>
		private void CreateAnswerDocs()
		{
			// Create Answer Doc
			AnswerDoc = new XmlDocument();
			XmlNode answersNode = AnswerDoc.CreateNode(XmlNodeType.Element, "UserAnswers", "");
			AnswerDoc.AppendChild(answersNode);

			// Update Session Doc with new answers
			SessionAnswerDoc = (XmlDocument) Session["AnswerDoc"];
			if (SessionAnswerDoc == null)
			{
				SessionAnswerDoc = new XmlDocument();
				XmlNode sessionNode = SessionAnswerDoc.CreateNode(XmlNodeType.Element, "Answers", "");
				SessionAnswerDoc.AppendChild(sessionNode);
			}

			FillAnswers(this);
			Session["AnswerDoc"] = SessionAnswerDoc;
		}			

		/// <summary>
		/// Removes the stored answer for QuestionID if present; the node is a direct child of the
		/// root because CreateAnswerNode appends it there.
		/// </summary>
		private void DeleteAnswerNode(XmlDocument Document, string QuestionID)
		{
			XmlNode answersNode = Document.DocumentElement;
			XmlNode answerNode = null;

			answerNode = Document.SelectSingleNode("//UserAnswer[@QuestionId = \"" + QuestionID + "\"]");
					
			if (answerNode != null) answersNode.RemoveChild(answerNode);
		}

		/// <summary>
		/// Replaces any existing UserAnswer for QuestionID, so each question has at most one node
		/// per document. Empty Answer or AnswerId is left out; MinAnswer and MaxAnswer are written
		/// only for the session document, UserId (the session id) only for the service one.
		/// </summary>
		private void CreateAnswerNode(XmlDocument Document, string QuestionID, string AnswerId, string Answer, string MinAnswer, string MaxAnswer, byte DocType)
		{
			XmlNode answersNode = Document.DocumentElement;
			XmlElement newNode = null;
			XmlNode oldNode = null;

			oldNode = Document.SelectSingleNode("//UserAnswer[@QuestionId = \"" + QuestionID + "\"]");
			if (oldNode != null) answersNode.RemoveChild(oldNode);

			newNode = Document.CreateElement("UserAnswer");

			if (ServiceDocType == DocType)
			{
				XmlAttribute newAttribute;
				newAttribute = Document.CreateAttribute("UserId");
				newAttribute.Value = Session.SessionID;
				newNode.Attributes.Append(newAttribute);
			}

			XmlAttribute attribute;
			attribute = Document.CreateAttribute("QuestionId");
			attribute.Value = QuestionID;
			newNode.Attributes.Append(attribute);
			if (Answer.Length != 0)
			{
				XmlAttribute answerAttribute;
				answerAttribute = Document.CreateAttribute("Answer");
				answerAttribute.Value = Answer;
				newNode.Attributes.Append(answerAttribute);
			}
			if (AnswerId.Length != 0)
			{
				XmlAttribute answerIdAttribute;
				answerIdAttribute = Document.CreateAttribute("AnswerId");
				answerIdAttribute.Value = AnswerId;
				newNode.Attributes.Append(answerIdAttribute);
			}
			if ((MinAnswer.Length != 0) && (DocType == SessionDocType))
			{
				XmlAttribute minAnswerAttribute;
				minAnswerAttribute = Document.CreateAttribute("MinAnswer");
				minAnswerAttribute.Value = MinAnswer;
				newNode.Attributes.Append(minAnswerAttribute);
			}
			if ((MaxAnswer.Length != 0) && (DocType == SessionDocType))
			{
				XmlAttribute maxAnswerAttribute;
				maxAnswerAttribute = Document.CreateAttribute("MaxAnswer");
				maxAnswerAttribute.Value = MaxAnswer;
				newNode.Attributes.Append(maxAnswerAttribute);
			}

			answersNode.AppendChild(newNode);
		}

		/// <summary>
		/// Walks the control tree depth-first, recursing into each control whose ID is null or
		/// lacks InputPrefix. For an input, the question id is the text after the first underscore,
		/// e.g. JQF1_7 gives 7. The switch matches the full type name from ToString, so only these
		/// exact control types are read.
		/// </summary>
		private void FillAnswers(Control Container)
		{
			// Lower bound carried from a JQF1 box to the JQF2 box after it; local to each call, so
			// both boxes must share a parent.
			string BeginValue = string.Empty;


			foreach (Control control in Container.Controls)
			{
				if ((control.ID != null) && (control.ID.StartsWith(InputPrefix)))
				{
					string QuestionID = control.ID;
					string UserQuestionID = QuestionID.Remove(0,QuestionID.IndexOf("_")+1); 

					switch(control.ToString())
					{
						case "System.Web.UI.WebControls.TextBox" :
							TextBox TextControl = (TextBox) control;
							// An empty box removes the session answer; a non-empty one is written
							// by one of the branches below.
							if (TextControl.Text.Length != 0) 
								if (control.ID.StartsWith("JQF1"))
								{
									// Range start: the service document gets it as Answer, while
									// the session node waits for the upper box.
									BeginValue = TextControl.Text;
									CreateAnswerNode(AnswerDoc, UserQuestionID, string.Empty, TextControl.Text, string.Empty, string.Empty, ServiceDocType);
								}
								else if (control.ID.StartsWith("JQF2"))
								{
									// Range end: the session node gets MinAnswer from the JQF1 box
									// and MaxAnswer from this one, e.g. 3 and 8; an empty JQF1
									// gives an empty MinAnswer, which is left out. The service
									// document gets nothing from this box.
									CreateAnswerNode(SessionAnswerDoc, UserQuestionID, string.Empty, string.Empty, BeginValue, TextControl.Text, SessionDocType);
									BeginValue = string.Empty;
								}
								else 
								{
									CreateAnswerNode(SessionAnswerDoc, UserQuestionID, string.Empty, TextControl.Text, string.Empty, string.Empty, SessionDocType);
									CreateAnswerNode(AnswerDoc, UserQuestionID, string.Empty, TextControl.Text, string.Empty, string.Empty, ServiceDocType);
								}
							else
								DeleteAnswerNode(SessionAnswerDoc, UserQuestionID);
							break;
						case "System.Web.UI.WebControls.DropDownList" :
							DropDownList DropDownListControl = (DropDownList) control;
							// A real choice stores the item text and Id in both documents, plus
							// the chosen answer's MinAnswer and MaxAnswer in the session document;
							// No Selection removes the session answer.
							if (DropDownListControl.Items[DropDownListControl.SelectedIndex].Value != EmptyValue)
							{
								XmlElement QuestionElement;
								XmlElement AnswerElement;
								string minValue;
								string maxValue;

								// Finds the question, then the Answer element whose Id equals the
								// selected value, to copy its bounds.
								QuestionElement = (XmlElement) QuestionsDoc.SelectSingleNode("//Question[@Id = \"" + UserQuestionID + "\"]");
								AnswerElement = (XmlElement) QuestionElement.SelectSingleNode("//Answer[@Id = \"" + DropDownListControl.Items[DropDownListControl.SelectedIndex].Value + "\"]");

								minValue = AnswerElement.GetAttribute("MinAnswer");
							
								maxValue = AnswerElement.GetAttribute("MaxAnswer");

								CreateAnswerNode(SessionAnswerDoc, UserQuestionID, 
									DropDownListControl.Items[DropDownListControl.SelectedIndex].Value, 
									DropDownListControl.Items[DropDownListControl.SelectedIndex].Text, 
									minValue, maxValue, SessionDocType);

								CreateAnswerNode(AnswerDoc, UserQuestionID, 
									DropDownListControl.Items[DropDownListControl.SelectedIndex].Value, 
									DropDownListControl.Items[DropDownListControl.SelectedIndex].Text, 
									string.Empty, string.Empty, ServiceDocType);
							}
							else
							{
								DeleteAnswerNode(SessionAnswerDoc, UserQuestionID);
							}
							break;
						case "System.Web.UI.WebControls.CheckBox" :
							CheckBox CheckBoxControl = (CheckBox) control;
							// Checked stores the checkbox text in both documents; unchecked
							// removes the session answer.
							if (CheckBoxControl.Checked)
							{
								CreateAnswerNode(SessionAnswerDoc, UserQuestionID,string.Empty,CheckBoxControl.Text,string.Empty,string.Empty,SessionDocType);
								CreateAnswerNode(AnswerDoc, UserQuestionID, string.Empty, CheckBoxControl.Text, string.Empty, string.Empty, ServiceDocType);
							}
							else 
							{
								DeleteAnswerNode(SessionAnswerDoc, UserQuestionID);
							}
							break;
						case "System.Web.UI.WebControls.RadioButton" :
							System.Web.UI.WebControls.RadioButton RadioButtonControl = (System.Web.UI.WebControls.RadioButton) control;
							// Only a checked button acts: a real answer stores its text in both
							// documents, and a checked No Selection removes the session answer.
							// Unchecked buttons change nothing.
							if (RadioButtonControl.Checked && (!RadioButtonControl.ID.StartsWith("JQFNOSEL_")))
							{
								CreateAnswerNode(SessionAnswerDoc, UserQuestionID,string.Empty,RadioButtonControl.Text,string.Empty,string.Empty,SessionDocType);
								CreateAnswerNode(AnswerDoc, UserQuestionID, string.Empty, RadioButtonControl.Text, string.Empty, string.Empty, ServiceDocType);
							}
							else if (RadioButtonControl.Checked && (RadioButtonControl.ID.StartsWith("JQFNOSEL_")))
							{
								DeleteAnswerNode(SessionAnswerDoc, UserQuestionID);
							}
							break;
					}
				}
				else 
				{
					FillAnswers(control);
				}
			}
		}
		

		/// <summary>
		/// The root parameter starts a questionnaire and resets the page to empty; a page parameter
		/// then overrides it. The later steps all read QuestionsDoc, so GetQuestionInfo must come
		/// first.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (Request.Params.GetValues("root") != null) 
			{
				QuestionRoot = Request.Params.GetValues("root")[0];
				QuestionPage = string.Empty;
			}

			if (Request.Params.GetValues("page") != null) QuestionPage = Request.Params.GetValues("page")[0];

			GetQuestionInfo();

			SetTitle();

			CreateQuestionTable();

			CreateValidationSummaryTable();
		}

		/// <summary>
		/// Acts only when every validator passed. Reloads the questions (normally from cache),
		/// collects and stores the answers, then redirects: an empty next page id goes to the
		/// matching page for the root, otherwise to the next questionnaire page, with values
		/// URL-encoded.
		/// </summary>
		protected void ContinueButton_Click(object sender, ImageClickEventArgs e)
		{
			if (Page.IsValid)
			{
				try
				{
					GetQuestionInfo();

					CreateAnswerDocs();

					StoreAnswers();

					if (QuestionPage == string.Empty)
						Response.Redirect("matchingpage.aspx?root=" + HttpUtility.UrlEncode(QuestionRoot));
					else
						Response.Redirect("questionnairepage.aspx?page=" + HttpUtility.UrlEncode(QuestionPage) + "&root=" + HttpUtility.UrlEncode(QuestionRoot));
				}
				catch (Exception ex)
				{
					EventLogger.LogException(ex);
					throw ex;
				}
			}
		}
	}
}
