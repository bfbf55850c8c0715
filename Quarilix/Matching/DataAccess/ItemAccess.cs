/*
 * Builds and runs one parameterised query that ranks items by how many of the given criteria their
 * properties satisfy. Each Criterion becomes one OR-joined clause that tests a property value
 * against its name. The rows are grouped per item code and counted, then filled into an
 * ItemDataSet. PercentMatch is then worked out in memory from that count.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Data;
using System.Data.OleDb;

			namespace Quarilix.Matching.DataAccess
			{
				/// <summary>
				/// This class handles all direct access to the database
	/// for the Item related tables.
				/// </summary>
				public class ItemAccess
				{

					/// <summary>
					/// Load all the properties of the item from the database.
		/// This method dynamically creates the sql needed to query the database.
					/// </summary>
					public ItemDataSet GetItems(ArrayList criterionList)
					{
						bool isBetween = false;
						int 
							nrcriteria;

						string 
							sqlStr;

						ArrayList parameterValues = new ArrayList();

						sqlStr = "SELECT ";
		// When the MatchMax setting is present and not empty, it caps the result with TOP n. A
		// value that is not an integer makes Convert.ToInt32 throw.
		string topValString = ConfigurationSettings.AppSettings.Get("MatchMax");
		if (topValString != null)
		{
			if (topValString.Length > 0)
			{
							sqlStr = sqlStr + "TOP " + Convert.ToInt32(topValString) + " ";
			}
		}

		// PercentMatch is selected as a literal 0 so the column exists. It is overwritten after
		// the fill.
		sqlStr = sqlStr + "ItemProperty.ITMPRO_ITEM_CODE AS ItemCode, "
						 + "COUNT(ItemProperty.ITMPRO_ITEM_CODE) As NrPropsThatMatch, 0 AS PercentMatch " 
						 + "FROM ItemProperty INNER JOIN Property ON ItemProperty.ITMPRO_PROPERTY_CODE = Property.PRO_CODE ";

						nrcriteria = criterionList.Count;
						if (nrcriteria != 0)
						{
							sqlStr = sqlStr + " WHERE ";
						}

						foreach(Criterion theCriterion in criterionList) 
						{
							// nrcriteria counts down, so "OR " is written between clauses but not
							// after the last one.
							nrcriteria = nrcriteria - 1;
							isBetween = false;
							switch (theCriterion.CriterionRelation) 
							{
								case Criterion.Relation.Equal: 
									sqlStr = sqlStr + "((ItemProperty.ITMPRO_VAL_VALUE=";  
									break;
								case Criterion.Relation.LessThan: 
									sqlStr = sqlStr + "((Right((Space(12)+ItemProperty.ITMPRO_VAL_VALUE), 12)<";  
									break;
								case Criterion.Relation.GreaterThan: 
									sqlStr = sqlStr + "((Right((Space(12)+ItemProperty.ITMPRO_VAL_VALUE), 12)>";  
									break;
								case Criterion.Relation.LessThanOrEqual: 
									sqlStr = sqlStr + "((Right((Space(12)+ItemProperty.ITMPRO_VAL_VALUE), 12)<=";  
									break;
								case Criterion.Relation.GreaterThanOrEqual: 
									sqlStr = sqlStr + "((Right((Space(12)+ItemProperty.ITMPRO_VAL_VALUE), 12)>=";  
									break;
								case Criterion.Relation.Between: 
									// Here and in the four comparisons above, both sides are
									// right-aligned to 12 characters so that text comparison
									// orders numbers of up to 12 characters numerically. For
									// example, "9" is padded to "           9", which sorts below
									// "          10".
									sqlStr = sqlStr + "(( " + @"Right((Space(12)+ItemProperty.ITMPRO_VAL_VALUE), 12) Between ";
									isBetween = true;
									break;
							}


							if (isBetween) 
							{
								// Adds three placeholders: lower bound, upper bound, then property
								// name. The parameter values must be added in this same order.
								sqlStr = sqlStr + " ? AND ?) AND (Property.PRO_NAME = ?)) ";
								parameterValues.Add(theCriterion.ParameterValue1.PadLeft(12));
								parameterValues.Add(theCriterion.ParameterValue2.PadLeft(12));
								parameterValues.Add(theCriterion.ParameterName);
							} 
							else 
							{
								sqlStr = sqlStr + " ?) AND (Property.PRO_NAME = ?)) ";
								// Only Equal compares the raw column, so its value is left
								// unpadded. Every other relation compares against the 12-character
								// padded form.
								parameterValues.Add(theCriterion.CriterionRelation == Criterion.Relation.Equal ? theCriterion.ParameterValue1 : theCriterion.ParameterValue1.PadLeft(12));
								parameterValues.Add(theCriterion.ParameterName);
							}

							if (nrcriteria > 0) 
							{
								sqlStr = sqlStr + "OR ";
							}
						}
				
						sqlStr = sqlStr + "GROUP BY ItemProperty.ITMPRO_ITEM_CODE ORDER BY COUNT(ItemProperty.ITMPRO_ITEM_CODE) DESC";

						ItemDataSet ds = new ItemDataSet(); 
				// The returned connection is closed. Fill opens it for the query and closes it
				// again.
				OleDbConnection cn = Configuration.GetConnection(); 
				OleDbDataAdapter da = new OleDbDataAdapter(sqlStr, cn);
				// OleDb parameters are positional, so they bind to the question marks in the order
				// they were added. For example, Weight greater 10 followed by Colour equal red
				// gives "          10", "Weight", "red", "Colour".
				foreach (object parameterValue in parameterValues)
				{
					da.SelectCommand.Parameters.Add(new OleDbParameter("?", parameterValue));
				}
						int rows = da.Fill(ds, ItemDataSet.TABLE);

				if (rows > 0)
				{
					foreach (DataRow dr in ds.Tables[0].Rows)
					{
						// The percentage uses integer division. With 3 criteria and an item
						// matching 2, the value is 100*2/3 = 66. With no criteria every item gets
						// 100.
						if (criterionList.Count > 0) 
							dr["PercentMatch"] = 100 * Convert.ToInt16(dr["NrPropsThatMatch"]) / criterionList.Count;
						else
							dr["PercentMatch"] = 100; 
					}
				}

				if (cn.State == ConnectionState.Open)
					cn.Close();

				return ds;
					}

				}
			}
