using System;
using System.Data;
using System.Data.OleDb;

namespace Quarilix.Matching.DataAccess
{
	/// <summary>
	/// Builds the XML schema and data of the property catalogue.
	/// </summary>
	public class SchemaGenerator
	{
		/// <summary>
		/// These aliases become the column names, and so the XML attribute names, of each Property
		/// element.
		/// </summary>
		private string propertyNameAlias = "PropertyName";
		private string propertyDescAlias = "PropertyDesc";
		private string propertyTypeNameAlias = "PropertyTypeName";
		private string propertyTypeDescAlias = "PropertyTypeDesc";
		private string propertyTypeXmlTypeAlias = "PropertyTypeXmlType";
		private string propertyTypeRangeAlias = "PropertyTypeRange";

		public SchemaGenerator()
		{

		}

		/// <summary>
		/// Returns its results through the two ref strings: the XSD of the catalogue data and the
		/// XML data itself.
		/// </summary>
		public void GetPropertyXmlSchema(ref string propertySchema, ref string propertyRange)
		{
			string sqlString;
			OleDbConnection sqlConn = Configuration.GetConnection();
			DataSet propertyMetaTypeDataSet = new DataSet();

			// The inner joins yield one row per pair of property and range value. A property whose
			// type has no Range rows is left out.
			sqlString = "SELECT " +
									"Property.PRO_NAME as " + propertyNameAlias + ", " +
									"Property.PRO_DESCRIPTION as " + propertyDescAlias + ", " +
									"PropertyType.PROTP_NAME as " + propertyTypeNameAlias + ", " +
									"PropertyType.PROTP_DESCRIPTION as " + propertyTypeDescAlias + ", " +
									"PropertyType.PROTP_XML_TYPE as " + propertyTypeXmlTypeAlias + ", " +
									"Range.VAL_VALUE as " + propertyTypeRangeAlias + " " +
									"FROM Property INNER JOIN " +
									"  PropertyType ON Property.PRO_PROTP_CODE = PropertyType.PROTP_CODE " +
									" INNER JOIN " +
									" Range ON PropertyType.PROTP_CODE = Range.VAL_PROTP_CODE " +
									" ORDER BY Property.PRO_NAME, PropertyType.PROTP_DESCRIPTION, Range.VAL_VALUE " ;

                // Any failure in building the adapter or filling the data set surfaces as this
                // single message.
                try
                {
                    OleDbDataAdapter sqlAdapter = new OleDbDataAdapter(sqlString, sqlConn);
                    sqlAdapter.Fill(propertyMetaTypeDataSet);
                }
                catch
                {
                    throw new Exception("Could not connect to the database.");
                }

				propertyMetaTypeDataSet.DataSetName = "QuarilixMatching";
				propertyMetaTypeDataSet.Namespace = "Quarilix.Matching.Data";
				// Renaming the table makes each row serialise as a Property element under the
				// QuarilixMatching root in the given namespace.
				propertyMetaTypeDataSet.Tables[0].TableName = "Property";

				// Mapping every column to an attribute puts each row's values on one Property
				// element, not in child elements.
				for (int col=0; col < propertyMetaTypeDataSet.Tables[0].Columns.Count; col++) 
				{ 
					propertyMetaTypeDataSet.Tables[0].Columns[col].ColumnMapping = System.Data.MappingType.Attribute; 
				}

				// The schema and the data are read after the renaming and attribute mapping, so
				// both reflect them.
				propertySchema = propertyMetaTypeDataSet.GetXmlSchema();
				propertyRange = propertyMetaTypeDataSet.GetXml();

		}

	}
}
