using System;
using System.Xml;
using Quarilix.NeighborhoodScraper.DataAccess;
using Xunit;

// NeighborhoodData scraping QuabeTix's Neighbourhood page (ExternalURL in App.config).
public class NeighborhoodDataTests
{
	/// <summary>
	/// The root and elements of GetNeighborhoodInfo as name=text. The call runs in an application
	/// domain of its own that reads App.config, since the test host's domain reads its own.
	/// </summary>
	static string[] Info(string state, string city)
	{
		AppDomainSetup setup = new AppDomainSetup();
		setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
		setup.ConfigurationFile = typeof(NeighborhoodDataTests).Assembly.Location + ".config";
		AppDomain domain = AppDomain.CreateDomain("NeighborhoodData", null, setup);
		try
		{
			domain.SetData("state", state);
			domain.SetData("city", city);
			domain.DoCallBack(GetInfo);
			return (string[])domain.GetData("info");
		}
		finally
		{
			AppDomain.Unload(domain);
		}
	}

	static void GetInfo()
	{
		AppDomain domain = AppDomain.CurrentDomain;
		XmlElement root = new NeighborhoodData().GetNeighborhoodInfo((string)domain.GetData("state"), (string)domain.GetData("city")).DocumentElement;
		string[] info = new string[root.ChildNodes.Count + 1];
		info[0] = root.Name;
		for (int i = 1; i < info.Length; i++)
			info[i] = root.ChildNodes[i - 1].Name + "=" + root.ChildNodes[i - 1].InnerText;
		domain.SetData("info", info);
	}

	[Fact]
	public void GetNeighborhoodInfoGivesTheCitysSevenFacts()
	{
		Assert.Equal(new[] { "NeighborhoodInfo", "Population=8336817", "NearestBigCity=Newark", "Distance=10 miles",
			"TimezoneDST=EST (UTC-5), DST", "IncomePerCap.=$47,173", "HouseholdInc.=$70,663", "UnemploymentRate=5.4%" },
			Info("NY", "New York"));
	}

	[Fact]
	public void ACityThePageLacksGivesEmptyFacts()
	{
		Assert.Equal(new[] { "NeighborhoodInfo", "Population=", "NearestBigCity=", "Distance=", "TimezoneDST=",
			"IncomePerCap.=", "HouseholdInc.=", "UnemploymentRate=" }, Info("TX", "Austin"));
	}

	[Fact]
	public void APageThatFailsGivesOnlyTheRoot()
	{
		Assert.Equal(new[] { "NeighborhoodInfo" }, Info("NY", "<b>"));
	}
}
