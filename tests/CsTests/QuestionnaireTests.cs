/*
 * Calls the Questionnaire facade proxy directly and parses the XML strings it returns. The tests
 * cover group lookup by name, the group list, a group's questions with their answers nested,
 * storing and reading back user answers, and the XSD of each reply. StoreAnswers returns the id of
 * the next group, or an empty string after the last one.
 */
using System;
using System.Web.Services.Protocols;
using System.Xml;
using RaltaZo.Quarilix.Questionnaire.BusinessFacade;
using Xunit;

// The Questionnaire service, served at /QuarilixQuestionnaire, through RaltaZo's Facade proxy.
public class QuestionnaireTests
{
	readonly Facade facade = new Facade();

	static XmlDocument Xml(string text)
	{
		XmlDocument document = new XmlDocument();
		document.LoadXml(text);
		return document;
	}

	static string Answer(string userId, string questionId, string answerId, string answer)
	{
		// Builds a UserAnswers document holding one answer; the values are joined in unescaped, so
		// none may hold an apostrophe.
		return "<UserAnswers><UserAnswer UserId='" + userId + "' QuestionId='" + questionId +
			"' AnswerId='" + answerId + "' Answer='" + answer + "'/></UserAnswers>";
	}

	[Fact]
	public void GetRootIdGivesTheGroupWithoutParent()
	{
		Assert.Equal("1", facade.GetRootId("Car"));
	}

	[Fact]
	public void GetRootIdOfANameWithoutGroupsIsAFault()
	{
		// A name with no groups faults rather than giving an empty id.
		Assert.Throws<SoapException>(() => facade.GetRootId("Boat"));
	}

	[Fact]
	public void GetGroupsListsTheGroupsAsAttributes()
	{
		XmlNodeList groups = Xml(facade.GetGroups("Car")).SelectNodes("/Groups/Group");
		Assert.Equal(2, groups.Count);
		// Each group's fields are attributes on its Group element; the second group's ParentId
		// points at root 1.
		Assert.Equal("Your household", ((XmlElement)groups[0]).GetAttribute("GroupName"));
		Assert.Equal("1", ((XmlElement)groups[1]).GetAttribute("ParentId"));
	}

	[Fact]
	public void GetQuestionsNestsTheAnswersInTheirQuestions()
	{
		XmlDocument group = Xml(facade.GetQuestions("1"));
		Assert.Equal("Your household", ((XmlElement)group.SelectSingleNode("/Group/Groups")).GetAttribute("GroupName"));
		// Group 1 wraps its questions in a Groups element, and question 1's answers come as 2, 5
		// and 7, in that order.
		Assert.Equal(3, group.SelectNodes("/Group/Groups/Question").Count);
		XmlNodeList seats = group.SelectNodes("/Group/Groups/Question[@Id='1']/Answer/@Answer");
		Assert.Equal(new[] { "2", "5", "7" }, new[] { seats[0].Value, seats[1].Value, seats[2].Value });
		Assert.Equal("true", ((XmlElement)group.SelectSingleNode("//Question[@Id='3']")).GetAttribute("Required"));
	}

	[Fact]
	public void StoreAnswersGivesTheNextGroupAndGetAnswersReadsThemBack()
	{
		// A new GUID per run keeps this user's stored answers apart from those of any earlier run.
		string user = Guid.NewGuid().ToString();
		// Storing group 1's answer gives "2", the next group; storing group 2 gives an empty
		// string, and a leading XML declaration is accepted.
		Assert.Equal("2", facade.StoreAnswers("1", Answer(user, "1", "2", "5")));
		Assert.Equal("", facade.StoreAnswers("2", "<?xml version=\"1.0\"?>" + Answer(user, "5", "6", "Yes")));

		XmlNodeList stored = Xml(facade.GetAnswers("Car", user)).SelectNodes("/UserAnswers/UserAnswer");
		Assert.Equal(2, stored.Count);
		XmlElement seats = (XmlElement)stored[0];
		Assert.Equal(new[] { user, "1", "2", "5" }, new[] { seats.GetAttribute("UserId"),
			seats.GetAttribute("QuestionId"), seats.GetAttribute("AnswerId"), seats.GetAttribute("Answer") });
		// An unknown user gives a UserAnswers document with no answers, not a fault.
		Assert.Empty(Xml(facade.GetAnswers("Car", "nobody")).SelectNodes("//UserAnswer"));
	}

	[Fact]
	public void TheSchemaMethodsGiveXsd()
	{
		const string xs = "http://www.w3.org/2001/XMLSchema";
		Assert.Equal(xs, Xml(facade.GetGroupsSchema()).DocumentElement.NamespaceURI);
		Assert.Equal(xs, Xml(facade.GetQuestionsSchema()).DocumentElement.NamespaceURI);
		XmlDocument answers = Xml(facade.GetAnswersSchema());
		Assert.Equal(xs, answers.DocumentElement.NamespaceURI);
		// Two calls must give the same XSD text.
		Assert.Equal(answers.OuterXml, Xml(facade.GetAnswersSchema()).OuterXml);
	}
}
