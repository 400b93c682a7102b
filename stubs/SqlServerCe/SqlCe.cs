// SQL Server Compact stand-in: System.Data.SqlServerCe's connection, command and reader, with only
// the members this project calls, handing the SQL to SQLite through Mono's Mono.Data.Sqlite. The
// .sdf file named as Data Source is a SQLite database here. Values are typed as SQL Server Compact
// types them from the declared column types. It is not SQL Server Compact.
using System.Globalization;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
	public sealed class SqlCeConnection : IDisposable
	{
		internal SqliteConnection m_sqlite;

		public SqlCeConnection(string connectionString)
		{
			ConnectionString = connectionString;
		}

		public string ConnectionString { get; set; }

		public ConnectionState State { get { return m_sqlite == null ? ConnectionState.Closed : m_sqlite.State; } }

		public void Open()
		{
			string dataSource = new Common.DbConnectionStringBuilder { ConnectionString = ConnectionString }["Data Source"].ToString();
			m_sqlite = new SqliteConnection("Data Source=" + Path.GetFullPath(dataSource) + ";Version=3");
			m_sqlite.Open();
		}

		public void Close()
		{
			if (m_sqlite != null) m_sqlite.Close();
			m_sqlite = null;
		}

		public void Dispose() { Close(); }
	}

	public sealed class SqlCeCommand : IDisposable
	{
		public SqlCeCommand() { }

		public SqlCeCommand(string commandText, SqlCeConnection connection)
		{
			CommandText = commandText;
			Connection = connection;
		}

		public string CommandText { get; set; }
		public SqlCeConnection Connection { get; set; }

		SqliteCommand Create()
		{
			if (Connection == null || Connection.m_sqlite == null)
				throw new InvalidOperationException("ExecuteReader requires an open and available Connection.");
			return new SqliteCommand(CommandText, Connection.m_sqlite);
		}

		public int ExecuteNonQuery()
		{
			using (SqliteCommand cmd = Create()) return cmd.ExecuteNonQuery();
		}

		public SqlCeDataReader ExecuteReader()
		{
			return new SqlCeDataReader(Create().ExecuteReader());
		}

		public void Dispose() { }
	}

	public sealed class SqlCeDataReader : IDisposable
	{
		readonly SqliteDataReader m_reader;

		internal SqlCeDataReader(SqliteDataReader reader)
		{
			m_reader = reader;
		}

		public int FieldCount { get { return m_reader.FieldCount; } }
		public bool Read() { return m_reader.Read(); }
		public bool IsDBNull(int ordinal) { return m_reader.IsDBNull(ordinal); }
		public object this[string name] { get { return this[m_reader.GetOrdinal(name)]; } }

		/// <summary>The value as SQL Server Compact types its declared column type; NULL as DBNull.</summary>
		public object this[int ordinal]
		{
			get
			{
				object value = m_reader.GetValue(ordinal);
				if (value == null || value is DBNull) return DBNull.Value;
				string type = m_reader.GetDataTypeName(ordinal).ToLowerInvariant();
				CultureInfo inv = CultureInfo.InvariantCulture;
				if (type.StartsWith("tinyint")) return Convert.ToByte(value, inv);
				if (type.StartsWith("smallint")) return Convert.ToInt16(value, inv);
				if (type.StartsWith("bigint")) return Convert.ToInt64(value, inv);
				if (type.StartsWith("int")) return Convert.ToInt32(value, inv);
				if (type.StartsWith("real")) return Convert.ToSingle(value, inv);
				if (type.StartsWith("float")) return Convert.ToDouble(value, inv);
				if (type.StartsWith("bit")) return Convert.ToBoolean(value, inv);
				if (type.StartsWith("numeric") || type.StartsWith("decimal") || type.StartsWith("money")) return Convert.ToDecimal(value, inv);
				if (type.StartsWith("datetime")) return Convert.ToDateTime(value, inv);
				if (type.Contains("char") || type.Contains("text")) return Convert.ToString(value, inv);
				return value;
			}
		}

		public void Close() { m_reader.Close(); }
		public void Dispose() { Close(); }
	}
}
