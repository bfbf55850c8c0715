/*
 * Runs GetNeighborhoodInfo inside a separate application domain whose configuration file is the
 * test assembly's .config, so ExternalURL is read from there. The places go in and the results
 * come out across the domain boundary through SetData and GetData. GetInfo flattens each reply
 * into the root name followed by name=text pairs. The tests cover a full set of facts, repeated
 * calls, a city with no table row, and a failed fetch.
 */
using System;
using System.Xml;
using Quarilix.NeighborhoodScraper.DataAccess;
using Xunit;

// NeighborhoodData scraping QuabeTix's Neighbourhood page (ExternalURL in App.config).
public class NeighborhoodDataTests
{
	/// <summary>
	/// The root and elements of GetNeighborhoodInfo as name=text, one array for each state and city
	/// pair in turn. The calls run in one application domain of their own that reads App.config,
	/// since the test host's domain reads its own.
	/// </summary>
	static string[][] Info(params string[] statesAndCities)
	{
		AppDomainSetup setup = new AppDomainSetup();
		// ApplicationBase is the test directory, so the new domain loads the same assemblies.
		setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
		setup.ConfigurationFile = typeof(NeighborhoodDataTests).Assembly.Location + ".config";
		AppDomain domain = AppDomain.CreateDomain("NeighborhoodData", null, setup);
		try
		{
			domain.SetData("places", statesAndCities);
			// DoCallBack runs the static GetInfo inside the new domain, so no object has to be
			// marshalled across for the call.
			domain.DoCallBack(GetInfo);
			return (string[][])domain.GetData("info");
		}
		finally
		{
			// Unloading in finally drops the domain even when the callback throws.
			AppDomain.Unload(domain);
		}
	}

	static void GetInfo()
	{
		AppDomain domain = AppDomain.CurrentDomain;
		string[] places = (string[])domain.GetData("places");
		// Places come in state and city pairs, so an odd count leaves the last state unused: five
		// strings give two calls.
		string[][] infos = new string[places.Length / 2][];
		for (int call = 0; call < infos.Length; call++)
		{
			XmlElement root = new NeighborhoodData().GetNeighborhoodInfo(places[2 * call], places[2 * call + 1]).DocumentElement;
			// Slot 0 holds the root name, so seven child elements give an array of eight.
			string[] info = infos[call] = new string[root.ChildNodes.Count + 1];
			info[0] = root.Name;
			for (int i = 1; i < info.Length; i++)
				info[i] = root.ChildNodes[i - 1].Name + "=" + root.ChildNodes[i - 1].InnerText;
		}
		domain.SetData("info", infos);
	}

	static readonly string[] NewYork = { "NeighborhoodInfo", "Population=8336817", "NearestBigCity=Newark", "Distance=10 miles",
		"TimezoneDST=EST (UTC-5), DST", "IncomePerCap.=$47,173", "HouseholdInc.=$70,663", "UnemploymentRate=5.4%" };

	[Fact]
	public void GetNeighborhoodInfoGivesTheCitysSevenFacts()
	{
		Assert.Equal(NewYork, Info("NY", "New York")[0]);
	}

	[Fact]
	public void CallsInARowEachGiveTheirCitysFacts()
	{
		string[][] infos = Info("NY", "New York", "CA", "San Diego", "NY", "New York");
		Assert.Equal(NewYork, infos[0]);
		Assert.Equal(new[] { "NeighborhoodInfo", "Population=1386932", "NearestBigCity=Los Angeles", "Distance=120 miles",
			"TimezoneDST=PST (UTC-8), DST", "IncomePerCap.=$46,460", "HouseholdInc.=$89,457", "UnemploymentRate=4.1%" }, infos[1]);
		Assert.Equal(NewYork, infos[2]);
	}

	[Fact]
	public void ACityThePageLacksGivesEmptyFacts()
	{
		// Austin has no table row on the page, so all seven elements are present but their text is
		// empty.
		Assert.Equal(new[] { "NeighborhoodInfo", "Population=", "NearestBigCity=", "Distance=", "TimezoneDST=",
			"IncomePerCap.=", "HouseholdInc.=", "UnemploymentRate=" }, Info("TX", "Austin")[0]);
	}

	[Fact]
	public void APageThatFailsGivesOnlyTheRoot()
	{
		// A city of "<b>" is expected to make the fetch fail, leaving the root with no children.
		Assert.Equal(new[] { "NeighborhoodInfo" }, Info("NY", "<b>")[0]);
	}
}
