/*
 * Opens a connection from the MatchConnectionString app setting to prove the database is
 * reachable, then closes it and returns the closed connection for the caller to reuse.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.OleDb;

namespace Quarilix.Matching.DataAccess
{
	/// <summary>
	/// Summary description for Configuration.
	/// </summary>
	public class Configuration
	{
		public Configuration(){}
		public static OleDbConnection GetConnection() 
		{

			OleDbConnection cnMain;

			try
			{
				cnMain = new OleDbConnection(ConfigurationSettings.AppSettings.Get("MatchConnectionString"));
					cnMain.Open();
					if (cnMain.State != ConnectionState.Open) 
					{
						throw new Exception("Could not connect to the database.");
					}
						
					// now close it
					cnMain.Close();
			}
			catch
			{
				// Any failure, including the state check above, surfaces as this same message,
				// without the original exception.
				throw new Exception("Could not connect to the database.");
			}

			return cnMain;
		}

	}
}
