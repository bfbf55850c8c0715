/*
 * Sends MatchingRequest criteria to the GetMatchingItems proxy: one element per property, with
 * Operator, Value1 and Value2 attributes. Match flattens the MatchResult reply into
 * ItemCode=PercentMatch pairs, so a whole ranking is checked with one string comparison. Where
 * items tie on percentage, the order isn't asserted, and Sorted first puts the pairs in text
 * order. GetProperties and the fault cases check the catalogue and the errors the service raises.
 */
using System.Web.Services.Protocols;
using System.Xml;
using RaltaZo.Quarilix.Matching.BusinessFacade;
using Xunit;

// The Matching service, served at /QuarilixMatching, through RaltaZo's MatchService proxy.
public class MatchingTests
{
	readonly MatchService service = new MatchService();

	// ItemCode=PercentMatch pairs of the reply, best first.
	string Match(string criteria)
	{
		XmlDocument reply = new XmlDocument();
		// Criteria are wrapped in the single MatchingRequest root, and the reply's root must be
		// MatchResult.
		reply.LoadXml(service.GetMatchingItems("<MatchingRequest>" + criteria + "</MatchingRequest>"));
		Assert.Equal("MatchResult", reply.DocumentElement.Name);
		string items = "";
		foreach (XmlElement item in reply.SelectNodes("/MatchResult/Item"))
			items += " " + item.GetAttribute("ItemCode") + "=" + item.GetAttribute("PercentMatch");
		return items.Trim();
	}

	[Fact]
	public void GetMatchingItemsRanksTheItemsByTheCriteriaTheyMeet()
	{
		// Item 2 meets both criteria and scores 100; item 1 scores 50, one of the two, and comes
		// after it.
		Assert.Equal("2=100 1=50", Match("<Seats Operator='Equal' Value1='5' Value2=''/>" +
			"<Price Operator='Between' Value1='15000' Value2='30000'/>"));
	}

	[Fact]
	public void BetweenComparesNumbersOfDifferentLengths()
	{
		// 900 to 1500 must be compared as numbers: as text, "900" sorts after "1500", so no value
		// would fall between them.
		Assert.Equal("1=100", Match("<RunningCosts Operator='Between' Value1='900' Value2='1500'/>"));
	}

	[Fact]
	public void GreaterAndLessCompareTheValues()
	{
		Assert.Equal("3=100 4=100", Sorted(Match("<Price Operator='Greater' Value1='30000'/>")));
		Assert.Equal("4=100", Match("<Seats Operator='Less' Value1='5'/>"));
		// Greater than 9000 and less than 10 take in all four items, each at 100 because only one
		// criterion is given.
		Assert.Equal("1=100 2=100 3=100 4=100", Sorted(Match("<Price Operator='Greater' Value1='9000'/>")));
		Assert.Equal("1=100 2=100 3=100 4=100", Sorted(Match("<Seats Operator='Less' Value1='10'/>")));
	}

	static string Sorted(string items)
	{
		// Splitting on single spaces matches how Match joins the pairs; an empty reply gives one
		// empty part.
		string[] parts = items.Split(' ');
		System.Array.Sort(parts);
		return string.Join(" ", parts);
	}

	[Fact]
	public void GetPropertiesGivesTheCatalogueAndItsSchema()
	{
		string schema = null, range = null;
		service.GetProperties(ref schema, ref range);
		XmlDocument xsd = new XmlDocument();
		xsd.LoadXml(schema);
		Assert.Equal("http://www.w3.org/2001/XMLSchema", xsd.DocumentElement.NamespaceURI);
		XmlDocument catalogue = new XmlDocument();
		catalogue.LoadXml(range);
		XmlNamespaceManager ns = new XmlNamespaceManager(catalogue.NameTable);
		ns.AddNamespace("m", "Quarilix.Matching.Data");
		// The catalogue is in the Quarilix.Matching.Data namespace, so the XPath needs the m
		// prefix to find its Property elements.
		Assert.Equal(11, catalogue.SelectNodes("/m:QuarilixMatching/m:Property", ns).Count);
		Assert.Equal(3, catalogue.SelectNodes("//m:Property[@PropertyName='Seats']", ns).Count);
	}

	[Fact]
	public void ARequestThatIsNotXmlIsAFault()
	{
		SoapException fault = Assert.Throws<SoapException>(() => service.GetMatchingItems("Seats=5"));
		// A string that is not XML fails with a message that names the string.
		Assert.Contains("No XML document could be created using the string: Seats=5", fault.Message);
	}

	[Fact]
	public void TwoMatchingRequestsAreAFault()
	{
		// The request has an R root holding two MatchingRequest elements, which the service
		// rejects.
		SoapException fault = Assert.Throws<SoapException>(() => service.GetMatchingItems(
			"<R><MatchingRequest/><MatchingRequest/></R>"));
		Assert.Contains("Only one element with the name 'MatchingRequest' is allowed.", fault.Message);
	}
}
