namespace Quarilix.InfoRetrieval.DataAccess
{
	public partial class daSQLInfoRetrieval
	{
		private System.Data.SqlClient.SqlCommand oCommand;
		private System.ComponentModel.Container components;
	}
}
