using System;
using System.Data;
using System.Data.SqlClient;
using GARVOVAN.SystemManager;

// Writes the settings it is given into Setup.config, connects through DataAccess, makes a table,
// inserts two rows inside a transaction, reads them back, prints the server time and commits.
// Usage: mono SystemManagerExample.exe <Data Source> [Initial Catalog] [User ID] [Password]
class Program
{
	static int Main(string[] args)
	{
		if (args.Length < 1)
		{
			Console.Error.WriteLine("usage: SystemManagerExample <Data Source> [Initial Catalog] [User ID] [Password]");
			return 2;
		}
		Configuration cnf = new Configuration();
		cnf.SetValue("appSettings", "Persist Security Info", "False");
		cnf.SetValue("appSettings", "Data Source", args[0]);
		cnf.SetValue("appSettings", "Initial Catalog", args.Length > 1 ? args[1] : "Example");
		cnf.SetValue("appSettings", "User ID", args.Length > 2 ? args[2] : "sa");
		cnf.SetValue("appSettings", "Password", args.Length > 3 ? args[3] : "");
		Console.WriteLine("Setup.config: " + cnf.GetFilePath());

		DataAccess da = new DataAccess();
		Console.WriteLine("Connection string: " + da.GetConnectionString());
		da.OpenConnection();
		string strTable = "Customer" + DateTime.Now.ToString("HHmmssfff");
		da.GetCommandText("CREATE TABLE " + strTable + " (ID int PRIMARY KEY, Name nvarchar(50), Balance decimal(18,2))").ExecuteNonQuery();

		da.BeginTransaction();
		string[] names = { "Alice", "Bob" };
		for (int i = 0; i < names.Length; i++)
		{
			da.AddParameter("@ID", i + 1, true);
			da.AddParameter("@Name", names[i]);
			da.AddParameter("@Balance", 100.5m * (i + 1));
			SqlCommand cmdInsert = da.InsertCommandText(strTable);
			cmdInsert.Transaction = da.GetTransaction();
			Console.WriteLine(cmdInsert.CommandText + " -> " + cmdInsert.ExecuteNonQuery() + " row");
		}

		SqlCommand cmdSelect = da.SelectCommandText(strTable);
		cmdSelect.Transaction = da.GetTransaction();
		Console.WriteLine(cmdSelect.CommandText);
		using (SqlDataReader reader = cmdSelect.ExecuteReader())
		{
			while (reader.Read())
				Console.WriteLine("  " + reader["ID"] + " " + reader["Name"] + " " + reader["Balance"]);
		}
		Console.WriteLine("Server time: " + da.GetCurrentDateTime().ToString("yyyy-MM-dd HH:mm:ss"));
		da.Commit();
		da.CloseConnection();
		Console.WriteLine("Committed.");
		return 0;
	}
}
