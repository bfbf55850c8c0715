using System.Xml;
using Quarilix.Matching.DataAccess;

namespace Quarilix.Matching.BusinessRules
{
	public class XmlSchemaEngine
	{
		private SchemaGenerator aSchemaGenerator;

		public XmlSchemaEngine()
		{
			aSchemaGenerator = new SchemaGenerator();
		}

		// Retrieves the available properties as an Xml schema or a compact Xml document 
		public void GetPropertiesSchema(ref string propertySchema, ref string propertyRange)
		{
			// Both strings are passed by reference and filled in by SchemaGenerator; the values
			// passed in may be replaced.
			aSchemaGenerator.GetPropertyXmlSchema(ref propertySchema, ref propertyRange);
		}

	}
}
