/*
 * Extends DataSet with helpers that add a named table and typed columns, which are serialised as
 * XML attributes; subclasses such as ItemDataSet call them in their constructors.
 */
using System;
using System.Data;

namespace Quarilix.Matching.DataAccess
{
	/// <summary>
	/// Summary description for SimpleDataSet.
	/// </summary>
	public class SimpleDataSet : DataSet
	{
		 public void AddTable(string name)
		 {
		  Tables.Add(name);
		 }

		 public void AddColumn(string table,
		  string caption,
		  string column,
		  string type,
		  bool allowNull,
		  object defaultValue)
		 {
		  DataColumn c = Tables[table].Columns.Add(column);
		  // The type must be a full name such as "System.Decimal". Type.GetType returns null for a
		  // name it cannot resolve.
		  c.DataType = Type.GetType(type);
		  c.AllowDBNull = allowNull;
		  c.ColumnName = column;
		  c.Caption = caption;
		  c.DefaultValue = defaultValue;
		  // Attribute mapping makes each value serialise as an attribute of the row element.
		  c.ColumnMapping = MappingType.Attribute;
		 }
	}
}
