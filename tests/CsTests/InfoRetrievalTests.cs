/*
 * Builds INFOREQUEST documents, sends them to the InfoRetrieval facade proxy and reads each reply
 * as a NewDataSet. The tests check List and Detail replies and their schemas, and how OrderBy,
 * SortOrder and item codes are handled. Codes pulls one table's ItemCode values in document order,
 * so an ordering can be compared as an array.
 */
using System.Web.Services.Protocols;
using System.Xml;
using RaltaZo.Quarilix.InfoRetrieval.BusinessFacade;
using Xunit;

// The InfoRetrieval service, served at /QuarilixInfoRetrieval, through RaltaZo's proxy.
public class InfoRetrievalTests
{
	readonly InfoRetrievalFacade facade = new InfoRetrievalFacade();

	/// <summary>
	/// Codes are joined into the XML unescaped, so a code holding a quote keeps it in the CODE
	/// text. A null type leaves the TYPE element out entirely, which the fault test relies on.
	/// </summary>
	static string Request(string type, string attributes, params string[] codes)
	{
		string items = "";
		foreach (string code in codes)
			items += "<ITEM><CODE>" + code + "</CODE></ITEM>";
		return "<INFOREQUEST " + attributes + ">" + (type == null ? "" : "<TYPE>" + type + "</TYPE>") +
			"<REQUESTTYPE>Car</REQUESTTYPE><ITEMS>" + items + "</ITEMS></INFOREQUEST>";
	}

	static XmlDocument Xml(string text)
	{
		XmlDocument document = new XmlDocument();
		document.LoadXml(text);
		return document;
	}

	static string[] Codes(string reply, string table)
	{
		// LoadXml throws on an empty string, so Codes suits only replies that are XML, even a data
		// set with no rows.
		XmlNodeList codes = Xml(reply).SelectNodes("/NewDataSet/" + table + "/ItemCode");
		string[] result = new string[codes.Count];
		for (int i = 0; i < codes.Count; i++)
			result[i] = codes[i].InnerText;
		return result;
	}

	[Fact]
	public void ListGivesTheValuesColumnsInTheRequestedOrder()
	{
		string request = Request("List", "OrderBy='Price' SortOrder='DESC'", "2", "3");
		string reply = facade.RetrieveInfo(request);
		// DESC on Price puts item 3 before item 2, and the List columns are exactly ItemCode, Name
		// and Price, in that order.
		Assert.Equal(new[] { "3", "2" }, Codes(reply, "SelectionData"));
		XmlNodeList columns = Xml(reply).SelectSingleNode("/NewDataSet/SelectionData").ChildNodes;
		Assert.Equal(new[] { "ItemCode", "Name", "Price" }, new[] { columns[0].Name, columns[1].Name, columns[2].Name });
		Assert.Equal(3, columns.Count);
		// A leading XML declaration must give the same rows in the same order.
		Assert.Equal(new[] { "3", "2" }, Codes(facade.RetrieveInfo("<?xml version=\"1.0\"?>" + request), "SelectionData"));

		XmlDocument schema = Xml(facade.RetrieveSchema(request));
		Assert.NotNull(schema.SelectSingleNode("//*[local-name()='element'][@name='SelectionData']"));
	}

	[Fact]
	public void DetailGivesEveryColumnOfTheItem()
	{
		string request = Request("Detail", "", "2");
		XmlNode detail = Xml(facade.RetrieveInfo(request)).SelectSingleNode("/NewDataSet/DetailData");
		Assert.Equal(10, detail.ChildNodes.Count);
		Assert.Equal("Family Estate", detail["Name"].InnerText);
		Assert.Equal("Diesel", detail["Fuel"].InnerText);
		Assert.Single(Xml(facade.RetrieveInfo(request)).SelectNodes("//DetailData"));

		XmlDocument schema = Xml(facade.RetrieveSchema(request));
		Assert.NotNull(schema.SelectSingleNode("//*[local-name()='element'][@name='DetailData']"));
		Assert.NotNull(schema.SelectSingleNode("//*[local-name()='element'][@name='Picture']"));
		// An unknown code gives an empty string, not an empty data set, so the reply can't go
		// through Xml.
		Assert.Equal("", facade.RetrieveInfo(Request("Detail", "", "99")));
	}

	[Fact]
	public void AnOrderByThatIsNotColumnNamesIsLeftOut()
	{
		// An OrderBy holding anything but column names is dropped as a whole, so both rows still
		// come back in no set order; only their count is checked.
		string reply = facade.RetrieveInfo(Request("List", "OrderBy='Price; DROP TABLE Cars' SortOrder='DESC'", "3", "1"));
		Assert.Equal(2, Codes(reply, "SelectionData").Length);
		// A comma list with a DESC and a bracketed column counts as column names and is applied,
		// giving 2 before 1.
		reply = facade.RetrieveInfo(Request("List", "OrderBy='Name DESC, [Price]'", "1", "2"));
		Assert.Equal(new[] { "2", "1" }, Codes(reply, "SelectionData"));
	}

	[Fact]
	public void ASortOrderOtherThanAscOrDescIsLeftOut()
	{
		// The bad SortOrder is dropped while OrderBy Price stays, so the order falls back to
		// ascending: 1, then 3.
		string reply = facade.RetrieveInfo(Request("List", "OrderBy='Price' SortOrder='DESC; DROP TABLE Cars'", "3", "1"));
		Assert.Equal(new[] { "1", "3" }, Codes(reply, "SelectionData"));
	}

	[Fact]
	public void ACodeWithAQuoteStaysInsideItsLiteral()
	{
		// The quote stays inside the SQL literal, so no code matches it: List gives a data set
		// with no rows and Detail the empty string.
		Assert.Empty(Codes(facade.RetrieveInfo(Request("List", "", "1' OR '1'='1")), "SelectionData"));
		Assert.Equal("", facade.RetrieveInfo(Request("Detail", "", "1' OR '1'='1")));
	}

	[Fact]
	public void ARequestWithoutTypeIsAFaultThatTheFacadeRaises()
	{
		// A request with no TYPE element fails on the service; the proxy raises a SoapException
		// whose message is expected to contain "Stacktrace: ".
		SoapException fault = Assert.Throws<SoapException>(() => facade.RetrieveInfo(Request(null, "", "1")));
		Assert.Contains("Stacktrace: ", fault.Message);
	}
}
