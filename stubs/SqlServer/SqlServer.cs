// Stand-in for the SQL Server providers that the InfoRetrieval data access (System.Data.SqlClient)
// and the Matching data access (System.Data.OleDb) call: SQL Server and its OLE DB provider can't
// be had here, so these classes run the same statements on SQLite files through Mono.Data.Sqlite.
// Mono.Data.Sqlite's classes are sealed, so each class here is a thin wrapper over one of them,
// with only the members that the callers use. It is compiled from source into both parts, so its
// types are taken before those of System.Data. The T-SQL that SQLite lacks is turned into SQLite's
// own: SELECT TOP n runs as LIMIT n, + between strings as ||, and SPACE and RIGHT are registered as
// SQLite functions.
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlClient
{
	public class SqlConnection
	{
		internal readonly SqliteConnection Inner = new SqliteConnection();

		static SqlConnection()
		{
			SqliteFunction.RegisterFunction(typeof(Space));
			SqliteFunction.RegisterFunction(typeof(Right));
		}

		public SqlConnection() {}

		public SqlConnection(string connectionString)
		{
			Inner.ConnectionString = connectionString;
		}

		public string ConnectionString
		{
			set { Inner.ConnectionString = value; }
		}

		public ConnectionState State
		{
			get { return Inner.State; }
		}

		public void Open()
		{
			Inner.Open();
		}

		public void Close()
		{
			Inner.Close();
		}

		[SqliteFunction(Name = "SPACE", Arguments = 1, FuncType = FunctionType.Scalar)]
		class Space : SqliteFunction
		{
			public override object Invoke(object[] args)
			{
				return new string(' ', Convert.ToInt32(args[0]));
			}
		}

		[SqliteFunction(Name = "RIGHT", Arguments = 2, FuncType = FunctionType.Scalar)]
		class Right : SqliteFunction
		{
			public override object Invoke(object[] args)
			{
				string text = Convert.ToString(args[0]);
				return text.Substring(Math.Max(0, text.Length - Convert.ToInt32(args[1])));
			}
		}
	}

	public class SqlCommand
	{
		internal readonly SqliteCommand Inner = new SqliteCommand();

		public SqlConnection Connection
		{
			set { Inner.Connection = value.Inner; }
		}

		public string CommandText
		{
			set { Inner.CommandText = ToSqlite(value); }
		}

		public SqliteParameterCollection Parameters
		{
			get { return Inner.Parameters; }
		}

		/// <summary>
		/// "SELECT TOP 10 a FROM t" becomes "SELECT a FROM t LIMIT 10". Outside string literals, +
		/// becomes || and a call of RIGHT, a keyword in SQLite, is quoted as "RIGHT".
		/// </summary>
		static string ToSqlite(string sql)
		{
			Match top = Regex.Match(sql, @"^\s*SELECT\s+TOP\s+(\d+)\s", RegexOptions.IgnoreCase);
			if (top.Success)
				sql = "SELECT " + sql.Substring(top.Length) + " LIMIT " + top.Groups[1].Value;
			return Regex.Replace(sql, @"'[^']*'|\+|\bRIGHT(?=\s*\()",
				m => m.Value[0] == '\'' ? m.Value : m.Value == "+" ? "||" : "\"RIGHT\"", RegexOptions.IgnoreCase);
		}
	}

	public class SqlDataAdapter
	{
		public SqlCommand SelectCommand;

		public SqlDataAdapter() {}

		public SqlDataAdapter(string selectCommandText, SqlConnection selectConnection)
		{
			SelectCommand = new SqlCommand();
			SelectCommand.Connection = selectConnection;
			SelectCommand.CommandText = selectCommandText;
		}

		public int Fill(DataSet dataSet)
		{
			using (SqliteDataAdapter adapter = new SqliteDataAdapter(SelectCommand.Inner))
				return adapter.Fill(dataSet);
		}

		public int Fill(DataSet dataSet, string srcTable)
		{
			using (SqliteDataAdapter adapter = new SqliteDataAdapter(SelectCommand.Inner))
				return adapter.Fill(dataSet, srcTable);
		}
	}
}

namespace System.Data.OleDb
{
	public class OleDbConnection : System.Data.SqlClient.SqlConnection
	{
		public OleDbConnection(string connectionString) : base(connectionString) {}
	}

	public class OleDbDataAdapter : System.Data.SqlClient.SqlDataAdapter
	{
		public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
			: base(selectCommandText, selectConnection) {}
	}

	/// <summary>
	/// OLE DB binds parameters by position, so the name is dropped: SQLite then binds the nameless
	/// parameters to the ? marks in order.
	/// </summary>
	public class OleDbParameter
	{
		readonly object value;

		public OleDbParameter(string name, object value)
		{
			this.value = value;
		}

		public static implicit operator SqliteParameter(OleDbParameter parameter)
		{
			return new SqliteParameter { Value = parameter.value };
		}
	}
}
