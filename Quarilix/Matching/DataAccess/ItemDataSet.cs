/*
 * Defines the result shape for item matching: a table "Item" with three non-null Decimal columns,
 * each defaulting to 0 and written as XML attributes under a "MatchResult" root.
 */
using System;
namespace Quarilix.Matching.DataAccess
{
	/// <summary>
	/// Summary description for ItemDataSet.
	/// </summary>
	public class ItemDataSet : SimpleDataSet
	{
		public ItemDataSet()
		{
			AddTable(TABLE);
			AddColumn(TABLE,
				ITEM_CODE,
				ITEM_CODE,
				"System.Decimal",
				false,
				0);
			AddColumn(TABLE,
				NRPROPSTHATMATCH,
				NRPROPSTHATMATCH,
				"System.Decimal",
				false,
				0);
			AddColumn(TABLE,
				PERCENTMATCH,
				PERCENTMATCH,
				"System.Decimal",
				false,
				0);
            DataSetName = "MatchResult";
		}

		private void InitializeComponent()
		{
		}
		public const string TABLE = "Item";
		public const string ITEM_CODE = "ItemCode";
		public const string NRPROPSTHATMATCH = "NrPropsThatMatch";
		public const string PERCENTMATCH = "PercentMatch";

	}
}
