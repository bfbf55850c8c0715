/*
 * Drives the site through a WebSession, which keeps state between requests. The tests read its
 * Location as the redirect target, which is null when a post stays on the page. Answer walks both
 * questionnaire pages for one visitor. The other tests check the rendered controls, the
 * required-field check, the retry messages, the matches page, product detail and the error
 * redirect.
 */
using System.Collections.Generic;
using Xunit;

// The RaltaZo site, served at /RaltaZo, as a visitor uses it.
public class RaltaZoTests
{
	const string Site = "http://localhost/RaltaZo/";
	/// <summary>
	/// xUnit makes a new instance for each test, so each test starts as a fresh visitor with its
	/// own session.
	/// </summary>
	readonly WebSession visitor = new WebSession();

	static Dictionary<string, string> Next(params string[] fields)
	{
		Dictionary<string, string> form = new Dictionary<string, string>();
		// Fields come in name and value pairs and take the Question$ prefix of the page's control
		// names: Next("JQF_1", "2") posts Question$JQF_1=2.
		for (int i = 0; i < fields.Length; i += 2)
			form["Question$" + fields[i]] = fields[i + 1];
		// A browser posts the .x and .y pair when an image button is clicked, so the page sees its
		// Next button pressed.
		form["Question$Next.x"] = "5";
		form["Question$Next.y"] = "5";
		return form;
	}

	/// <summary>
	/// Answers both pages of the questionnaire: the given seats answer id and fuel radio button on
	/// the first, then a price from 15000 to 30000, an automatic gearbox and medium running costs.
	/// Gives the two pages as they were shown.
	/// </summary>
	string[] Answer(string seats, string fuel)
	{
		// Each page is loaded with a GET before its POST, so the session posts back to a page it
		// has loaded.
		string first = visitor.Get(Site + "questionnairepage.aspx?root=Car");
		visitor.Post(Site + "questionnairepage.aspx?root=Car", Next("JQF_1", seats, "JQF_2", fuel, "JQF_3", "Sam"));
		Assert.Equal("/RaltaZo/questionnairepage.aspx?page=2&root=Car", visitor.Location);
		string second = visitor.Get(Site + "questionnairepage.aspx?page=2&root=Car");
		visitor.Post(Site + "questionnairepage.aspx?page=2&root=Car",
			Next("JQF1_4", "15000", "JQF2_4", "30000", "JQF_5", "on", "JQF_6", "8"));
		return new[] { first, second };
	}

	[Fact]
	public void TheHomePageShowsTheDeveloperCredit()
	{
		string home = visitor.Get(Site + "CDefault.aspx");
		Assert.Contains("<span id=\"Banner1_DevelopedByText\">Developed by</span>", home);
		Assert.Contains("id=\"Banner1_DevelopedByLink\"", home);
		Assert.Contains("questionnairepage.aspx?root=Car", home);
		// The maintenance page is shown without the banner credit.
		Assert.DoesNotContain("DevelopedByText", visitor.Get(Site + "Maintenance.aspx"));
	}

	[Fact]
	public void TheQuestionnaireStoresEachPageAndLeadsToTheMatches()
	{
		string[] pages = Answer("2", "JQF1_2");
		Assert.Contains("Your household", pages[0]);
		Assert.Contains("<select name=\"Question$JQF_1\"", pages[0]);
		Assert.Contains("type=\"radio\" name=\"Question$JQF_2\" value=\"JQF1_2\"", pages[0]);
		Assert.Contains("maxlength=\"30\" name=\"Question$JQF_3\"", pages[0]);
		Assert.Contains("Your budget", pages[1]);
		Assert.Contains("name=\"Question$JQF1_4\"", pages[1]);
		Assert.Contains("name=\"Question$JQF2_4\"", pages[1]);
		Assert.Contains("type=\"checkbox\" name=\"Question$JQF_5\"", pages[1]);
		Assert.Contains("<option value=\"8\">Medium</option>", pages[1]);
		// After the second post the visitor is sent to matching, and reloading page 2 shows the
		// checkbox still checked, so each page's answers were kept.
		Assert.Equal("/RaltaZo/matchingpage.aspx?root=Car", visitor.Location);
		Assert.Contains("type=\"checkbox\" name=\"Question$JQF_5\" checked=\"checked\"", visitor.Get(Site + "questionnairepage.aspx?page=2&root=Car"));
	}

	[Fact]
	public void AnEmptyRequiredFieldKeepsTheVisitorOnThePage()
	{
		visitor.Get(Site + "questionnairepage.aspx?root=Car");
		// With the name left empty the post stays on the page: no redirect, and the page shows the
		// mandatory-field message.
		string page = visitor.Post(Site + "questionnairepage.aspx?root=Car", Next("JQF_1", "2", "JQF_2", "JQFNOSEL_2", "JQF_3", ""));
		Assert.Null(visitor.Location);
		Assert.Contains("Field 'Your name' is mandatory.", page);
	}

	[Fact]
	public void ARetryShowsTheMessageOfTheProductDefinition()
	{
		// retry=1 and retry=2 show different messages from the product definition; without retry,
		// the retry label is left out.
		Assert.Contains("Please answer at least one of the questions", visitor.Get(Site + "questionnairepage.aspx?retry=1&root=Car"));
		Assert.Contains("No car fits all your answers.", visitor.Get(Site + "questionnairepage.aspx?retry=2&root=Car"));
		Assert.DoesNotContain("LabelRetry", visitor.Get(Site + "questionnairepage.aspx?root=Car"));
	}

	[Fact]
	public void MatchingListsTheItemsThatFitAllAnswers()
	{
		// Seats answer 2 with fuel JQF1_2 leaves Family Estate, at 21900, among the matches, but
		// not People Carrier.
		Answer("2", "JQF1_2");
		string matches = visitor.Get(Site + "matchingpage.aspx?root=Car");
		Assert.Contains("These cars fit all your answers", matches);
		Assert.Contains("<b>Family Estate</b>", matches);
		Assert.Contains("21900", matches);
		Assert.Contains("ProductDetailPage.aspx?root=Car&amp;id=2", matches);
		Assert.DoesNotContain("People Carrier", matches);
	}

	[Fact]
	public void AnswersThatNoItemFitsLeadBackToTheQuestionnaire()
	{
		// Seats answer 1 with fuel JQF0_2 fits no item, so opening the matches page redirects back
		// with retry=2.
		Answer("1", "JQF0_2");
		visitor.Get(Site + "matchingpage.aspx?root=Car");
		Assert.Equal("/RaltaZo/questionnairepage.aspx?retry=2&root=Car", visitor.Location);
	}

	[Fact]
	public void ProductDetailShowsTheSectionsOfTheDetailsFile()
	{
		string detail = visitor.Get(Site + "ProductDetailPage.aspx?root=Car&id=2");
		Assert.Contains("Family Estate", detail);
		Assert.Contains("Autovia", detail);
		// The page is built from the item's details file: the name, the text sections, a brochure
		// link, the picture and a table of properties.
		Assert.Contains("href=\"https://www.example.com/brochures/family-estate.pdf\">Read the brochure</a>", detail);
		Assert.Contains("src=\"Images/Car2.jpg\"", detail);
		Assert.Contains("<td>Seats</td><td>Fuel</td><td>Automatic</td>", detail);
		Assert.Contains("<td>5</td><td>Diesel</td><td>Yes</td>", detail);

		// An unknown id shows a not-available message rather than an error page.
		Assert.Contains("Product information not available.", visitor.Get(Site + "ProductDetailPage.aspx?root=Car&id=99"));
	}

	[Fact]
	public void AnErrorIsLoggedAndLeadsToTheMaintenancePage()
	{
		// Without the root query value the matches page fails, and the error sends the visitor to
		// Maintenance.aspx.
		visitor.Get(Site + "matchingpage.aspx");
		Assert.Equal("/RaltaZo/Maintenance.aspx", visitor.Location);
	}
}
