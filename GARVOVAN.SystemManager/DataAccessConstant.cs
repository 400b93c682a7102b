/*
 * Declares a contract for SQL Server data access through ADO.NET, covering connections,
 * transactions, command creation and parameters. It also holds string constants: a type name and
 * two T-SQL isolation-level statements.
 */
using System;
using System.Data.SqlClient ;

namespace GARVOVAN.SystemManager

{
	public interface IDataAccess
	{
		
		void OpenConnection();
		void CloseConnection();

		SqlConnection GetConnection();
		SqlTransaction GetTransaction();
		
		void BeginTransaction();
		void Commit();
		void Rollback();

		string GetConnectionString();
		string GetConnectionStringFromConfig();
		string GetConnectionStringFromConfig(string strFilePath);
		
		SqlCommand GetCommandSP();	
		SqlCommand GetCommandText();
		SqlCommand GetCommandTable();

			
		SqlCommand GetCommandSP(string strCommandText);
		SqlCommand GetCommandText(string strCommandText);
		SqlCommand GetCommandTable(string strCommandText);

		SqlCommand SelectCommandText(string strTableName);
		SqlCommand InsertCommandText(string strTableName);
		SqlCommand DeleteCommandText(string strTableName);
		SqlCommand SelectCommandTextByPrimaryKeyID(string strTableName);

		void AddParameter (string ParameterName, Object SetValue);
		void AddParameter (string ParameterName, Object SetValue, bool isPrimaryKey );

		DateTime GetCurrentDateTime();
		
		void SetIsolationLevelReadCommitted();
		void SetIsolationLevelReadUnCommitted();
		void TransCountIsOne();

	}

	public class DataAccessConstant
	{
		public const string FULL_NAME = "GARVOVAN.SystemManager.DataAccess";
		
		/// <summary>
		/// A T-SQL statement that, when run on a connection, sets read-committed isolation for that
		/// session's later statements.
		/// </summary>
		public const string ISOLATION_READ_COMMITTED = "SET TRANSACTION ISOLATION LEVEL READ COMMITTED"; 
		/// <summary>
		/// Read-uncommitted isolation lets queries see rows that other transactions have changed
		/// but not yet committed.
		/// </summary>
		public const string ISOLATION_READ_UNCOMMITTED = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED"; 
	}

}
