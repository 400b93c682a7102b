/*
 * Wraps one SQL Server connection per instance, builds its connection string from configuration
 * values, and hands out SqlCommand objects bound to that connection and to the current
 * transaction. Nested BeginTransaction/Commit/Rollback calls are counted in a depth field, and
 * only the outermost call starts, commits or rolls back the single real SqlTransaction. Every
 * command goes through p_GetCommand, which first checks that the depth and the transaction object
 * agree, then opens the connection if it is closed or broken. AddParameter calls queue
 * column/value pairs that the insert, delete and select builders turn into SQL text and bound
 * parameters; the insert, delete and key-select builders then empty the queue.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;

namespace GARVOVAN.SystemManager
{
	public class DataAccess : IDataAccess
	{
		SqlConnection	m_sqlConnection;
		SqlTransaction	m_sqlTransaction;
		/// <summary>
		/// Nesting depth of BeginTransaction calls; it must be zero exactly when m_sqlTransaction
		/// is null, and p_TransactionsMustBeBalanced enforces this before every command.
		/// </summary>
		int				m_intTransactionLevel;
		/// <summary>
		/// Pending Parameter entries from AddParameter, in call order; that order becomes the
		/// column order in generated SQL, and the list persists across calls until a builder clears
		/// it.
		/// </summary>
		ArrayList		m_ParameterList = new ArrayList();

		/// <summary>
		/// Only sets the connection string; the connection is opened later by OpenConnection or
		/// lazily by the first command.
		/// </summary>
		public DataAccess()
		{
			try
			{
				m_sqlConnection = new SqlConnection();
				m_sqlConnection.ConnectionString = p_GetConnectionStringFromConfig(string.Empty);
			}
			catch (Exception ex) { throw ex; }
		}

		/// <summary>
		/// A non-empty path makes the configuration come from that file instead of the default one.
		/// </summary>
		public DataAccess(string strFilePath)
		{
			try
			{
				m_sqlConnection = new SqlConnection();
				m_sqlConnection.ConnectionString = p_GetConnectionStringFromConfig(strFilePath);
			}
			catch (Exception ex) { throw ex; }
		}

		~DataAccess()
		{
		}

		#region IDataAccess 멤버
		// Description			::	SqlConnection 과 SqlTransaction 의 ConnectionString 은
		//						생성자에서 값을 가지고 있는다.
		public void OpenConnection()
		{
			try
			{
				m_sqlConnection.Open();
				// Resetting the depth here means a freshly opened connection starts with no nested
				// transaction counted.
				m_intTransactionLevel = 0;
			}
			catch (Exception ex) { throw ex; }
		}

		public void CloseConnection()
		{
			try
			{
				if (m_sqlConnection.State != ConnectionState.Closed)
				{
					// A pending transaction stops the close with an exception, so the connection
					// stays open until the caller commits or rolls back down to depth zero.
					p_TransactionsMustBeBalanced();
					if (m_sqlTransaction != null)
						throw new Exception("There's still uncommited transactions.");
					m_sqlConnection.Close();
				}
			}
			catch (Exception ex) { throw ex; }
		}

		public SqlConnection GetConnection()
		{
			return m_sqlConnection;
		}

		public SqlTransaction GetTransaction()
		{
			return m_sqlTransaction;
		}

		// Description		::	m_sqlConnection 도 Open 하게 된다.
		public void BeginTransaction()
		{
			string strMessage;
			try
			{
				p_TransactionsMustBeBalanced();
				if (m_intTransactionLevel < 0)
					m_intTransactionLevel = 0;

				// Compares the client depth with the server's @@TRANCOUNT before any change, so a
				// mismatch is caught before another level is added.
				p_TransactionMustBeBalanceOnBegin();

				// Only the outermost Begin creates a real SqlTransaction; deeper calls just count,
				// so two Begins leave depth 2 and one transaction.
				if (m_intTransactionLevel == 0)
				{
					m_sqlTransaction = m_sqlConnection.BeginTransaction();
					m_intTransactionLevel = 1;
				}
				else
				{
					m_intTransactionLevel = m_intTransactionLevel + 1;
				}
			}
			catch (Exception ex)
			{
				// Any failure, including the balance checks, resets the transaction state through
				// p_CloseTransaction; when the connection is closed or broken, the message is
				// prefixed to tell the user to close the form.
				strMessage = string.Empty;
				if (m_sqlConnection.State == ConnectionState.Closed
					|| m_sqlConnection.State == ConnectionState.Broken)
					strMessage = "Close this form! ";
				p_CloseTransaction();
				if (strMessage != string.Empty)
					throw new Exception(strMessage + ex.Message);
				else
					throw ex;
			}
		}

		public void Commit()
		{
			try
			{
				p_TransactionsMustBeBalanced();
				// Only the call that takes depth from 1 to 0 commits on the server: Begin, Begin,
				// Commit leaves depth 1 with nothing sent, and the second Commit commits the work
				// of both levels. At depth 0 the call does nothing.
				if (m_intTransactionLevel == 1)
				{
					m_sqlTransaction.Commit();
					m_intTransactionLevel = 0;
					m_sqlTransaction = null;
				}
				else
				{
					if (m_intTransactionLevel > 0)
						m_intTransactionLevel--;
				}
			}
			catch (Exception ex)
			{
				// On failure the transaction object is disposed and the depth reset, so the
				// instance can begin a new transaction.
				p_CloseTransaction();
				throw ex;
			}
		}

		public void Rollback()
		{
			try
			{
				p_TransactionsMustBeBalanced();
				// As with Commit, an inner Rollback only lowers the depth; work is undone only
				// when the outermost Rollback runs, so an inner Rollback followed by an outer
				// Commit still commits.
				if (m_intTransactionLevel == 1)
				{
					m_sqlTransaction.Rollback();
					m_intTransactionLevel = 0;
					m_sqlTransaction = null;
				}
				else
				{
					if (m_intTransactionLevel > 0)
						m_intTransactionLevel--;
				}
			}
			catch (Exception ex)
			{
				p_CloseTransaction();
				throw ex;
			}
		}

		public string GetConnectionString()
		{
			return m_sqlConnection.ConnectionString;
		}

		public string GetConnectionStringFromConfig()
		{
			return p_GetConnectionStringFromConfig(string.Empty);
		}

		public string GetConnectionStringFromConfig(string strFilePath)
		{
			return p_GetConnectionStringFromConfig(strFilePath);
		}

		public SqlCommand GetCommandSP()
		{
			return p_GetCommand(CommandType.StoredProcedure, null);
		}

		public SqlCommand GetCommandText()
		{
			return p_GetCommand(CommandType.Text, null);
		}

		/// <summary>
		/// Without text this returns the same plain-text command as GetCommandText().
		/// </summary>
		public SqlCommand GetCommandTable()
		{
			return p_GetCommand(CommandType.Text, null);
		}

		public SqlCommand GetCommandSP(string strCommandText)
		{
			return p_GetCommand(CommandType.StoredProcedure, strCommandText);
		}

		public SqlCommand GetCommandText(string strCommandText)
		{
			return p_GetCommand(CommandType.Text, strCommandText);
		}

		public SqlCommand GetCommandTable(string strCommandText)
		{
			// The name is appended as given, so "Orders" gives "SELECT * FROM Orders".
			return p_GetCommand(CommandType.Text, "SELECT * FROM " + strCommandText);
		}

		/// <summary>
		/// Unlike insert, delete and the select by key, this leaves the parameter list in place and
		/// attaches no values.
		/// </summary>
		public SqlCommand SelectCommandText(string strTableName)
		{
			SqlCommand cmd = p_GetCommand(CommandType.Text, null);

			try
			{
				// Columns come from the queued parameters, or from the table's own columns when
				// none are queued.
				cmd.CommandText = p_GenerateSelectCommandString(strTableName, false);
			}
			catch (Exception ex) { throw ex; }

			return cmd;
		}

		public SqlCommand InsertCommandText(string strTableName)
		{
			SqlCommand cmd = p_GetCommand(CommandType.Text, null);

			// The queue is cleared in finally, so even a failed call leaves the next one starting
			// with no parameters.
			try
			{
				// Both the column list and the bound values use every queued parameter, key or
				// not; @ID and @Name give INSERT INTO T (ID, Name) VALUES (@ID, @Name).
				cmd.CommandText = p_GenerateInsertCommandString(strTableName);
				foreach (Parameter ParameterItem in m_ParameterList)
				{
					cmd.Parameters.AddWithValue(ParameterItem.Name, ParameterItem.SetValue);
				}
			}
			catch (Exception ex) { throw ex; }
			finally { m_ParameterList.Clear(); }

			return cmd;
		}

		public SqlCommand DeleteCommandText(string strTableName)
		{
			SqlCommand cmd = p_GetCommand(CommandType.Text, null);

			try
			{
				cmd.CommandText = p_GenerateDeleteCommandString(strTableName);
				// Only key parameters become WHERE terms and bound values; the clear discards the
				// non-key entries.
				p_AddKeyParameters(cmd);
			}
			catch (Exception ex) { throw ex; }
			finally { m_ParameterList.Clear();}

			return cmd;
		}

		public SqlCommand SelectCommandTextByPrimaryKeyID(string strTableName)
		{
			SqlCommand cmd = p_GetCommand(CommandType.Text, null);

			try
			{
				// Queued names choose the selected columns, while key names also feed the WHERE
				// clause, so the queue needs at least one key entry.
				cmd.CommandText = p_GenerateSelectCommandString(strTableName, true);
				p_AddKeyParameters(cmd);
			}
			catch (Exception ex) { throw ex; }
			finally { m_ParameterList.Clear(); }

			return cmd;
		}

		public void  AddParameter(string ParameterName, object SetValue)
		{
			p_AddParameter(ParameterName, SetValue, false);
		}

		public void AddParameter(string ParameterName, object SetValue, bool isPrimaryKey)
		{
			p_AddParameter(ParameterName, SetValue, isPrimaryKey);
		}

		public DateTime GetCurrentDateTime()
		{
			return p_GetCurrentDateTime();
		}

		public void SetIsolationLevelReadCommitted()
		{
			try {p_SetIsolationLevelReadCommitted();}
			catch (Exception ex) {throw ex;}
		}

		public void SetIsolationLevelReadUnCommitted()
		{
			try { p_SetIsolationLevelReadUnCommitted(); }
			catch (Exception ex) { throw ex; }
		}

		public void TransCountIsOne()
		{
			try { p_TransCountIsOne(); }
			catch (Exception ex) { throw ex; }
		}
		#endregion

		#region private 메소드들
		private string p_GetConnectionStringFromConfig(string strFilePath)
		{
			string strConn = "";
			Configuration cnfGARVOVANConfig;

			// An empty path selects the default Configuration; any other value is passed on as a
			// file path.
			if (strFilePath != string.Empty)
				cnfGARVOVANConfig = new Configuration(strFilePath);
			else
				cnfGARVOVANConfig = new Configuration();

			try
			{
				// Each value is read from the same configuration section and appended as
				// key=value, followed by a fixed application name and a 600-second connect
				// timeout.
				strConn += "Persist Security Info="+cnfGARVOVANConfig.GetValue(ConfigurationConstant.SECTION, ConfigurationConstant.PERSIST_SECURITY_INFO) + ";";
				strConn += "User ID=" + cnfGARVOVANConfig.GetValue(ConfigurationConstant.SECTION, ConfigurationConstant.USER_ID) + ";";
				strConn += "Password=" + cnfGARVOVANConfig.GetValue(ConfigurationConstant.SECTION, ConfigurationConstant.PASSWORD) + ";";
				strConn += "Initial Catalog=" + cnfGARVOVANConfig.GetValue(ConfigurationConstant.SECTION, ConfigurationConstant.INITIAL_CATALOG) + ";";
				strConn += "Data Source=" + cnfGARVOVANConfig.GetValue(ConfigurationConstant.SECTION, ConfigurationConstant.DATA_SOURCE) + ";";
				string strAppName = "Dorleno 090429";
				strConn += "Application Name=" + strAppName + ";";
				strConn += "Connect Timeout=600;";
			}
			catch (Exception ex) { throw ex; }

			return strConn;
		}

		private SqlCommand p_GetCommand(CommandType cmdType, string strCommandText)
		{
			// Every command, including the internal @@TRANCOUNT and GETDATE queries, fails here if
			// the depth and the transaction object disagree.
			p_TransactionsMustBeBalanced();

			SqlCommand cmd = new SqlCommand();

			cmd.CommandTimeout = 300;		// Nothing 또는 0 으로 세팅할 수 있으나 delete 명령은 300초가 필요하다고 함.
			cmd.CommandType = cmdType;
			cmd.CommandText = strCommandText;
			cmd.Connection = m_sqlConnection;
			// Attaching the current transaction, or null at depth 0, makes the command run inside
			// the outstanding transaction, which SqlClient requires when one is active on the
			// connection.
			cmd.Transaction = m_sqlTransaction;
			// Opening lazily here lets BeginTransaction and the builders work on a connection that
			// OpenConnection never opened.
			if (m_sqlConnection.State == ConnectionState.Closed ||
				m_sqlConnection.State == ConnectionState.Broken)
					m_sqlConnection.Open();

			return cmd;
		}

		private void p_TransactionsMustBeBalanced()
		{
			if ((m_intTransactionLevel > 0 && m_sqlTransaction == null) ||
				(m_intTransactionLevel < 1 && m_sqlTransaction != null))
					throw new Exception("Unbalanced transactions.");
		}

		private void p_TransactionMustBeBalanceOnBegin()
		{
			// The client counts an open transaction but the server reports none; the depth is
			// cleared, and BeginTransaction's catch drops the transaction object.
			if (m_intTransactionLevel > 0 && p_intServerTransactionCount() == 0)
			{
				m_intTransactionLevel = 0;
				throw new Exception("Unbalanced transactions between server and client.");
			}
			// The client counts none but the server has one open, for example one begun through
			// command text; it is rolled back on the server before throwing.
			if (m_intTransactionLevel == 0 && p_intServerTransactionCount() > 0)
			{
				p_GetCommand(CommandType.Text, "ROLLBACK TRANSACTION").ExecuteNonQuery();
				m_intTransactionLevel = 0;
				m_sqlTransaction = null;
				throw new Exception("Unbalanced transactions between server and client.");
			}
		}

		private int p_intServerTransactionCount()
		{
			string strCommand = "SELECT @@TRANCOUNT AS intCount";
			SqlCommand cmd = p_GetCommand(CommandType.Text, strCommand);
			object objRet = cmd.ExecuteScalar();
			int intReturnCount = 0;
			// @@TRANCOUNT comes back as an int, so the unboxing cast matches; a null result counts
			// as zero.
			if (objRet != null)
				intReturnCount = (int)objRet;
			return intReturnCount;
		}

		private string p_GenerateSelectCommandString(string strTableName, bool bolUseWhere)
		{
			string strCommandText = "SELECT ";

			if (m_ParameterList.Count == 0)
			{
				// DB에서 테이블의 칼럼을 조회
				ArrayList arrFieldList = p_PopulateFieldList(strTableName);
				foreach (string strField in arrFieldList)
					strCommandText = strCommandText + strField + ", ";
				// Drops the trailing ", " left after the last column.
				strCommandText = strCommandText.Remove(strCommandText.Length - 2, 2);
				strCommandText = strCommandText + " FROM " + strTableName;
			}
			else
			{
				// m_ParameterList에 Add된 것을 칼럼으로 셋팅
				foreach (Parameter ParameterItem in m_ParameterList)
					strCommandText = strCommandText + ParameterItem.Name.Trim('@') + ", ";

				strCommandText = strCommandText.Remove(strCommandText.Length - 2, 2);
				strCommandText = strCommandText + " FROM " + strTableName;
			}

			if (bolUseWhere == true)
			{
				// Each key parameter adds "col = @col AND ", and the last five characters remove
				// the final " AND "; key @ID gives WHERE ID = @ID. Trim('@') turns the parameter
				// name into the column name, so names are expected in the form @Column.
				strCommandText = strCommandText + " WHERE ";
				foreach (Parameter ParameterItem in m_ParameterList)
				{
					if (ParameterItem.isKey == true)
						strCommandText = strCommandText + ParameterItem.Name.Trim('@') + " = " + ParameterItem.Name + " AND ";
				}
				strCommandText = strCommandText.Remove(strCommandText.Length - 5, 5);
			}

			return strCommandText;
		}

		private string p_GenerateInsertCommandString(string strTableName)
		{
			string strCommandText = "INSERT INTO " + strTableName + " (";

			foreach (Parameter ParameterItem in m_ParameterList)
				strCommandText = strCommandText + ParameterItem.Name.Trim('@') + ", ";

			strCommandText = strCommandText.Remove(strCommandText.Length - 2, 2);
			strCommandText = strCommandText + ") VALUES (";

			foreach (Parameter ParameterItem in m_ParameterList)
				strCommandText = strCommandText + ParameterItem.Name + ", ";

			// The same ordered list supplies column names without '@' and parameter names with it,
			// so the two lists always line up.
			strCommandText = strCommandText.Remove(strCommandText.Length - 2, 2) + ")";

			return strCommandText;
		}

		private string p_GenerateDeleteCommandString(string strTableName)
		{
			// Uses the same key-only WHERE as the select; at least one key parameter is needed for
			// the clause to be complete.
			string strCommandText = "DELETE FROM " + strTableName + " WHERE ";

			foreach (Parameter ParameterItem in m_ParameterList)
			{
				if (ParameterItem.isKey == true)
					strCommandText = strCommandText + ParameterItem.Name.Trim('@') + " = " + ParameterItem.Name + " AND ";
			}

			strCommandText = strCommandText.Remove(strCommandText.Length - 5, 5);

			return strCommandText;
		}

		/// <summary>
		/// One queued column: Name is the @-prefixed parameter name, SetValue is the value to bind,
		/// and isKey marks a WHERE-clause column.
		/// </summary>
		private struct Parameter {
			public string Name;
			public object SetValue;
			public bool isKey;
		}

		private void p_AddParameter(string ParameterName, object SetValue, bool isPrimaryKey)
		{
			Parameter NewParameter;
			NewParameter.Name = ParameterName;
			NewParameter.SetValue = SetValue;
			NewParameter.isKey = isPrimaryKey;
			// Duplicates are not filtered, so adding the same name twice repeats the column in the
			// generated text.
			m_ParameterList.Add(NewParameter);
		}

		/// <summary>
		/// Only key parameters are bound, matching the WHERE clause built from them.
		/// </summary>
		private void p_AddKeyParameters(SqlCommand cmd)
		{
			foreach (Parameter ParameterItem in m_ParameterList)
			{
				if (ParameterItem.isKey)
					cmd.Parameters.AddWithValue(ParameterItem.Name, ParameterItem.SetValue);
			}
		}

		private DateTime p_GetCurrentDateTime()
		{
			string strCommand = "SELECT GETDATE()";
			SqlCommand cmd = p_GetCommand(CommandType.Text, strCommand);
			// GETDATE() runs on the server, so the value reflects the database server's clock
			// rather than the local machine's.
			DateTime dteCurrent = (System.DateTime) cmd.ExecuteScalar();

			return dteCurrent;
		}

		private void p_TransCountIsOne()
		{
			// Requires exactly one open server transaction, as when only the outermost
			// BeginTransaction has run.
			if (p_intServerTransactionCount() != 1)
				throw new Exception("Server transaction count is not one.");
		}

		private void p_CloseTransaction()
		{
			// The live transaction is rolled back and released first, so it is not left open on the
			// connection. If that fails too, the state stays as it was for a later Rollback.
			if (m_sqlTransaction != null)
				m_sqlTransaction.Dispose();
			// The depth and the object are reset even when no transaction exists, restoring the
			// balanced zero state.
			m_sqlTransaction = null;
			m_intTransactionLevel =0;
		}

		private ArrayList p_PopulateFieldList(string strTableName)
		{
			// DB에서 테이블의 칼럼을 조회하여 배열 리턴
			ArrayList arrFieldList = new ArrayList();
			// Column names are cut to 50 characters, and the table name is passed as a bound
			// parameter rather than spliced into the text.
			string strQuery = "SELECT LEFT(syscolumns.name,50) FROM syscolumns, systypes WHERE OBJECT_NAME(id) = @strTableName " 
				+ "AND systypes.xtype = syscolumns.xtype AND systypes.status IN (0, 2)";

			SqlCommand cmd = p_GetCommand(CommandType.Text, strQuery);
			cmd.Parameters.AddWithValue("@strTableName", strTableName);
			// The reader is closed in finally, so the connection is free for the next command even
			// if reading fails.
			SqlDataReader drdTemp = cmd.ExecuteReader();
			try
			{
				while (drdTemp.Read())
					arrFieldList.Add(drdTemp.GetString(0));
			}
			catch (Exception ex) { throw ex; }
			finally { if (drdTemp.IsClosed == false) drdTemp.Close();}

			return arrFieldList;
		}

		private void p_SetIsolationLevelReadCommitted()
		{
			// Executes the statement held in the constant on this connection, inside the current
			// transaction if there is one.
			SqlCommand cmd = p_GetCommand(CommandType.Text, DataAccessConstant.ISOLATION_READ_COMMITTED);
			cmd.ExecuteNonQuery();
		}

		private void p_SetIsolationLevelReadUnCommitted()
		{
			SqlCommand cmd = p_GetCommand(CommandType.Text, DataAccessConstant.ISOLATION_READ_UNCOMMITTED);
			cmd.ExecuteNonQuery();
		}

		#endregion
	}
}
