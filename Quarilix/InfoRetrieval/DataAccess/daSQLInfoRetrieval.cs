namespace Quarilix.InfoRetrieval.DataAccess
{
	
	public partial class daSQLInfoRetrieval : System.ComponentModel.Component
	{
		/// <summary>
		/// Constructing this component opens a database connection, so a bad setting or an
		/// unreachable server throws here.
		/// </summary>
		public daSQLInfoRetrieval()
		{
			oCommand = new System.Data.SqlClient.SqlCommand();
			
			//This call is required by the Component Designer.
			InitializeComponent();

			//Build Connection
			oCommand.Connection = this.BuildDBConn();
			
		}

		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		
		private System.Data.SqlClient.SqlConnection BuildDBConn()	
		{			
			System.Data.SqlClient.SqlConnection oDBConn = new System.Data.SqlClient.SqlConnection();
			//Configuration
			string connString;
			// This returns null when the appSettings key is absent, and Open then fails.
			connString = System.Configuration.ConfigurationSettings.AppSettings.Get("IRConnectionString");
			
			//Connection Propertiess
			oDBConn.ConnectionString=connString;
			
			//Connection
			oDBConn.Open();
			return oDBConn;
		}


		public System.Data.DataSet GetDataSet( string SQLCommand,string TableName)
		{
			//created to ADO data adpater
			System.Data.SqlClient.SqlDataAdapter daSQLAdapter = new System.Data.SqlClient.SqlDataAdapter();
			//created data set
			System.Data.DataSet dsDataSet = new System.Data.DataSet();

			oCommand.CommandText=SQLCommand;

			daSQLAdapter.SelectCommand=oCommand;
			// The connection is already open, so Fill leaves it open afterwards.
			daSQLAdapter.Fill(dsDataSet,TableName);

			return dsDataSet;
		}

		/// <summary>
		/// GetDataSet with parameters: ParameterValues[i] is bound to the SQL's ParameterNames[i]. The
		/// parameters are cleared again afterwards, since the command is shared by every call.
		/// </summary>
		public System.Data.DataSet GetDataSet(string SQLCommand, string TableName, string[] ParameterNames, object[] ParameterValues)
		{
			for (int i = 0; i < ParameterNames.Length; i++)
				oCommand.Parameters.AddWithValue(ParameterNames[i], ParameterValues[i]);
			try
			{
				return GetDataSet(SQLCommand, TableName);
			}
			finally
			{
				oCommand.Parameters.Clear();
			}
		}

	}
}
