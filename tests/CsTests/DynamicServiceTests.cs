/*
 * Each test builds a DynamicService from a URL whose [%] tokens are filled from a
 * ContentUtility.ToArray list, then checks the typed reply. A result comes one of two ways.
 * GetResult can take a type and arguments in one call. Otherwise the constructor stores the type
 * and arguments, StoreResult runs them on a ThreadManager thread, and the parameterless GetResult
 * reads the stored value back. ContentUtility's type conversions and token replacement are checked
 * on their own, with no service call.
 */
using System.Threading;
using System.Xml;
using Quarilix.InfoRetrieval.DynamicServiceAccess;
using Xunit;

// DynamicService and ThreadManager calling the served Questionnaire service over HTTP GET.
public class DynamicServiceTests
{
	/// <summary>
	/// Base of the served Questionnaire methods; each test appends a method name and a query whose
	/// [%] token takes the argument.
	/// </summary>
	const string Questionnaire = "http://localhost/QuarilixQuestionnaire/Questionnaire.asmx/";

	[Fact]
	public void GetResultGivesTheTypedReplyOfTheUrlWithItsTokensReplaced()
	{
		DynamicService rootId = new DynamicService(Questionnaire + "GetRootId?GroupsName=[%]");
		Assert.Equal("1", rootId.GetResult(ContentUtility.Types.STRING, ContentUtility.ToArray("Car")));
		DynamicService groups = new DynamicService(Questionnaire + "GetGroups?GroupsName=[%]");
		XmlDocument reply = (XmlDocument)groups.GetResult(ContentUtility.Types.XMLDOCUMENT, ContentUtility.ToArray("Car"));
		Assert.Equal(2, reply.SelectNodes("/Groups/Group").Count);
	}

	[Fact]
	public void GetResultIsNullForAnUndefinedTypeAndForACallThatFails()
	{
		DynamicService rootId = new DynamicService(Questionnaire + "GetRootId?GroupsName=[%]");
		// Null is expected for three cases rather than an exception: the undefined type, Boat (a
		// name with no groups, which the service faults on), and even INT on the Car root, whose
		// STRING reply is "1".
		Assert.Null(rootId.GetResult(ContentUtility.Types.undefined, ContentUtility.ToArray("Car")));
		Assert.Null(rootId.GetResult(ContentUtility.Types.STRING, ContentUtility.ToArray("Boat")));
		Assert.Null(rootId.GetResult(ContentUtility.Types.INT, ContentUtility.ToArray("Car")));
	}

	[Fact]
	public void ThreadManagerRunsTheStoredCallsAndWaitsForThem()
	{
		DynamicService car = new DynamicService(Questionnaire + "GetRootId?GroupsName=[%]", ContentUtility.Types.STRING, ContentUtility.ToArray("Car"));
		DynamicService groups = new DynamicService(Questionnaire + "GetGroups?GroupsName=[%]", ContentUtility.Types.XMLDATADOCUMENT, ContentUtility.ToArray("Car"));
		ThreadManager threads = new ThreadManager();
		threads.AddThread(new ThreadStart(car.StoreResult));
		threads.AddThread(new ThreadStart(groups.StoreResult));
		// The stored result is null until StoreResult has run on a thread, so the parameterless
		// GetResult gives nothing before StartAllThreads.
		Assert.Null(car.GetResult());
		threads.StartAllThreads();
		threads.WaitForAllThreads();
		Assert.Equal("1", car.GetResult());
		Assert.Equal(2, ((XmlDataDocument)groups.GetResult()).SelectNodes("/Groups/Group").Count);
		// WaitForAllThreads returns only once the stored calls are done, so by then thread 0 no
		// longer runs.
		Assert.False(threads.IsThreadRunning(0));
	}

	[Fact]
	public void ContentUtilityConvertsBetweenTypesNamesAndValues()
	{
		Assert.Equal(ContentUtility.Types.INT, ContentUtility.FromString("int"));
		// FromString matches the lowercase type keyword, not the framework name: "int" gives INT
		// but "Int32" gives undefined, and undefined maps back to the empty string.
		Assert.Equal(ContentUtility.Types.undefined, ContentUtility.FromString("Int32"));
		Assert.Equal("XmlDataDocument", ContentUtility.FromEnum(ContentUtility.Types.XMLDATADOCUMENT));
		Assert.Equal("", ContentUtility.FromEnum(ContentUtility.Types.undefined));
		// XmlDataDocument derives from XmlDocument, so FromType must tell the subclass apart and
		// give XMLDATADOCUMENT for it.
		Assert.Equal(ContentUtility.Types.XMLDATADOCUMENT, ContentUtility.FromType(new XmlDataDocument()));
		Assert.Equal(ContentUtility.Types.XMLDOCUMENT, ContentUtility.FromType(new XmlDocument()));
	}

	[Fact]
	public void ReplaceTokensEncodesTheValuesInOrder()
	{
		// Values are URL-encoded and fill the [%] tokens left to right: "a b&c" becomes a+b%26c
		// and 5 stays 5.
		Assert.Equal("http://h/x?a=a+b%26c&b=5", ContentUtility.ReplaceTokens("http://h/x?a=[%]&b=[%]", ContentUtility.ToArray("a b&c", 5)));
		// With fewer values than tokens, the tokens left over stay as [%].
		Assert.Equal("http://h/x?a=1&b=[%]", ContentUtility.ReplaceTokens("http://h/x?a=[%]&b=[%]", ContentUtility.ToArray(1)));
		Assert.Equal("[%]x=1", ContentUtility.ReplaceTokens("[%]x=1", ContentUtility.ToArray(2)));
		// A value that is itself "[%]" is encoded to %5b%25%5d before it goes in, so it can't be
		// taken for the next token, which stays unreplaced.
		Assert.Equal("http://h/x?a=%5b%25%5d&b=[%]", ContentUtility.ReplaceTokens("http://h/x?a=[%]&b=[%]", ContentUtility.ToArray("[%]")));
	}
}
