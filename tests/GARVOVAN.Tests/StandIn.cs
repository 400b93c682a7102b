using System;
using System.IO;
using GARVOVAN.SystemManager;

namespace GARVOVAN.Tests
{
	/// <summary>Setup.config files that point at the SQL Server stand-in started by tests/run.sh.</summary>
	public static class StandIn
	{
		public static string DataSource
		{
			get
			{
				string strPort = Environment.GetEnvironmentVariable("GARVOVAN_SQL_PORT");
				if (string.IsNullOrEmpty(strPort))
					throw new InvalidOperationException("GARVOVAN_SQL_PORT is not set: run the tests through tests/run.sh.");
				return "127.0.0.1," + strPort;
			}
		}

		/// <summary>Writes every key of a Setup.config (a new temporary one unless a path is given).</summary>
		public static string WriteSetupConfig(string strPath = null)
		{
			strPath = strPath ?? Path.Combine(Path.GetTempPath(), "garvovan-" + Guid.NewGuid().ToString("N") + ".config");
			Configuration cnf = new Configuration(strPath);
			cnf.SetValue("appSettings", "Provider", "SQLOLEDB.1");
			cnf.SetValue("appSettings", "Persist Security Info", "False");
			cnf.SetValue("appSettings", "User ID", "sa");
			cnf.SetValue("appSettings", "Password", "secret");
			cnf.SetValue("appSettings", "Initial Catalog", "GarvovanTests");
			cnf.SetValue("appSettings", "Data Source", DataSource);
			cnf.SetValue("appSettings", "Log Path", Path.GetTempPath());
			return strPath;
		}
	}
}
