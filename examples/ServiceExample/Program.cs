using System;
using System.Threading;
using System.Xml;
using Quarilix.InfoRetrieval.DynamicServiceAccess;
using Quarilix.NeighborhoodScraper.DataAccess;

// Uses the two libraries that no part calls against the started system: the neighbourhood facts
// scraped from QuabeTix, and the Questionnaire service called over HTTP GET, one call at a time and
// two at once.
class Program
{
	const string Questionnaire = "http://localhost/QuarilixQuestionnaire/Questionnaire.asmx/";

	static void Main()
	{
		Console.WriteLine(new NeighborhoodData().GetNeighborhoodInfo("NY", "New York").OuterXml);

		object[] car = ContentUtility.ToArray("Car");
		DynamicService rootId = new DynamicService(Questionnaire + "GetRootId?GroupsName=[%]");
		Console.WriteLine("Root group: " + rootId.GetResult(ContentUtility.Types.STRING, car));
		DynamicService groups = new DynamicService(Questionnaire + "GetGroups?GroupsName=[%]");
		Console.WriteLine(((XmlDocument)groups.GetResult(ContentUtility.Types.XMLDOCUMENT, car)).OuterXml);

		DynamicService first = new DynamicService(Questionnaire + "GetRootId?GroupsName=[%]", ContentUtility.Types.STRING, car);
		DynamicService second = new DynamicService(Questionnaire + "GetQuestions?GroupId=[%]", ContentUtility.Types.STRING, ContentUtility.ToArray("2"));
		ThreadManager threads = new ThreadManager();
		threads.AddThread(new ThreadStart(first.StoreResult));
		threads.AddThread(new ThreadStart(second.StoreResult));
		threads.StartAllThreads();
		threads.WaitForAllThreads();
		Console.WriteLine("At once: " + first.GetResult());
		Console.WriteLine(second.GetResult());
	}
}
