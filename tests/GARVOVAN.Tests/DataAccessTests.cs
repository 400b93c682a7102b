using System;
using System.Data;
using System.Data.SqlClient;
using GARVOVAN.SystemManager;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class DataAccessTests
	{
		string m_strConfig;
		DataAccess m_da;
		string m_strTable;

		[SetUp]
		public void SetUp()
		{
			m_strConfig = StandIn.WriteSetupConfig();
			m_da = new DataAccess(m_strConfig);
			m_strTable = "T" + Guid.NewGuid().ToString("N").Substring(0, 8);
			m_da.GetCommandText("CREATE TABLE " + m_strTable + " (ID int PRIMARY KEY, Name nvarchar(50), Amount decimal(18,2))").ExecuteNonQuery();
		}

		[TearDown]
		public void TearDown()
		{
			if (m_da.GetTransaction() != null) m_da.Rollback();
			m_da.CloseConnection();
		}

		int CountFromOtherConnection()
		{
			using (SqlConnection cn = new SqlConnection(m_da.GetConnectionString()))
			{
				cn.Open();
				return (int)new SqlCommand("SELECT COUNT(*) FROM " + m_strTable, cn).ExecuteScalar();
			}
		}

		[Test]
		public void ConnectsFromSetupConfigAndRefusesCloseInTransaction()
		{
			string strConn = m_da.GetConnectionStringFromConfig(m_strConfig);
			StringAssert.Contains("Data Source=" + StandIn.DataSource + ";", strConn);
			StringAssert.Contains("Initial Catalog=GarvovanTests;", strConn);
			StringAssert.Contains("Password=secret;", strConn);
			StringAssert.Contains("Data Source=" + StandIn.DataSource + ";", m_da.GetConnectionString());

			m_da.CloseConnection();
			m_da.OpenConnection();
			Assert.That(m_da.GetConnection().State, Is.EqualTo(ConnectionState.Open));
			m_da.BeginTransaction();
			Exception ex = Assert.Throws<Exception>(() => m_da.CloseConnection());
			Assert.That(ex.Message, Is.EqualTo("There's still uncommited transactions."));
			m_da.Commit();
			m_da.CloseConnection();
			Assert.That(m_da.GetConnection().State, Is.EqualTo(ConnectionState.Closed));
		}

		[Test]
		public void NestedTransactionsReachTheServerOnlyAtTheOutermost()
		{
			m_da.BeginTransaction();
			SqlTransaction tx = m_da.GetTransaction();
			m_da.BeginTransaction();
			Assert.That(m_da.GetTransaction(), Is.SameAs(tx));
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (1, 'a')").ExecuteNonQuery();
			m_da.TransCountIsOne();
			m_da.Commit();
			Assert.That(m_da.GetTransaction(), Is.SameAs(tx));
			Assert.That(CountFromOtherConnection(), Is.EqualTo(0));
			m_da.Commit();
			Assert.That(m_da.GetTransaction(), Is.Null);
			Assert.That(CountFromOtherConnection(), Is.EqualTo(1));

			m_da.BeginTransaction();
			m_da.BeginTransaction();
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (2, 'b')").ExecuteNonQuery();
			m_da.Rollback();
			m_da.Rollback();
			Assert.That(CountFromOtherConnection(), Is.EqualTo(1));
		}

		[Test]
		public void BeginChecksTheServerTransactionCount()
		{
			m_da.BeginTransaction();
			m_da.GetCommandText("COMMIT TRANSACTION").ExecuteNonQuery();
			Exception ex = Assert.Throws<Exception>(() => m_da.BeginTransaction());
			Assert.That(ex.Message, Is.EqualTo("Unbalanced transactions between server and client."));
			Assert.That(m_da.GetTransaction(), Is.Null);
			Assert.Throws<Exception>(() => m_da.TransCountIsOne());
		}

		[Test]
		public void FailedCommitLeavesNoTransactionPendingOnTheConnection()
		{
			m_da.BeginTransaction();
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (1, 'a')").ExecuteNonQuery();
			SqlDataReader rd = m_da.GetCommandText("SELECT * FROM " + m_strTable).ExecuteReader();
			Assert.Throws<InvalidOperationException>(() => m_da.Commit());
			rd.Close();
			m_da.Rollback();
			m_da.BeginTransaction();
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (2, 'b')").ExecuteNonQuery();
			m_da.Commit();
			Assert.That(m_da.GetCommandText("SELECT ID FROM " + m_strTable).ExecuteScalar(), Is.EqualTo(2));
		}

		[Test]
		public void BeginRollsBackAServerTransactionTheClientDidNotStart()
		{
			m_da.GetCommandText("BEGIN TRANSACTION").ExecuteNonQuery();
			Exception ex = Assert.Throws<Exception>(() => m_da.BeginTransaction());
			Assert.That(ex.Message, Is.EqualTo("Unbalanced transactions between server and client."));
			Assert.That(m_da.GetCommandText("SELECT @@TRANCOUNT").ExecuteScalar(), Is.EqualTo(0));
			m_da.BeginTransaction();
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (1, 'a')").ExecuteNonQuery();
			m_da.Commit();
			Assert.That(CountFromOtherConnection(), Is.EqualTo(1));
		}

		[Test]
		public void CommandBuildersBindConnectionAndTransaction()
		{
			m_da.CloseConnection();
			SqlCommand cmdSP = m_da.GetCommandSP("usp_Missing");
			Assert.That(m_da.GetConnection().State, Is.EqualTo(ConnectionState.Open));
			Assert.That(cmdSP.CommandType, Is.EqualTo(CommandType.StoredProcedure));
			Assert.That(Assert.Throws<SqlException>(() => cmdSP.ExecuteNonQuery()).Number, Is.EqualTo(2812));

			m_da.BeginTransaction();
			m_da.GetCommandText("INSERT INTO " + m_strTable + " (ID, Name) VALUES (1, 'a'), (2, 'b')").ExecuteNonQuery();
			DataTable dt = new DataTable();
			new SqlDataAdapter(m_da.GetCommandTable(m_strTable)).Fill(dt);
			Assert.That(dt.Rows.Count, Is.EqualTo(2));
			Assert.That(dt.Rows[1]["Name"], Is.EqualTo("b"));
			foreach (SqlCommand cmd in new[] { m_da.GetCommandText(), m_da.GetCommandSP(), m_da.GetCommandTable() })
			{
				Assert.That(cmd.Connection, Is.SameAs(m_da.GetConnection()));
				Assert.That(cmd.Transaction, Is.SameAs(m_da.GetTransaction()));
				Assert.That(cmd.CommandTimeout, Is.EqualTo(300));
			}
			SqlCommand cmdText = m_da.GetCommandText("SELECT COUNT(*) FROM " + m_strTable);
			Assert.That(cmdText.ExecuteScalar(), Is.EqualTo(2));
			m_da.Commit();
		}

		[Test]
		public void GeneratesInsertDeleteAndSelectFromParameters()
		{
			m_da.CloseConnection();
			m_da.AddParameter("@ID", 7, true);
			m_da.AddParameter("@Name", "Seven");
			m_da.AddParameter("@Amount", 12.5m);
			SqlCommand cmdInsert = m_da.InsertCommandText(m_strTable);
			Assert.That(cmdInsert.CommandText, Is.EqualTo("INSERT INTO " + m_strTable + " (ID, Name, Amount) VALUES (@ID, @Name, @Amount)"));
			Assert.That(cmdInsert.ExecuteNonQuery(), Is.EqualTo(1));

			Assert.That(m_da.SelectCommandText(m_strTable).CommandText, Is.EqualTo("SELECT ID, Name, Amount FROM " + m_strTable));

			m_da.BeginTransaction();
			m_da.AddParameter("@ID", 7, true);
			m_da.AddParameter("@Name", "Seven");
			SqlCommand cmdByKey = m_da.SelectCommandTextByPrimaryKeyID(m_strTable);
			Assert.That(cmdByKey.CommandText, Is.EqualTo("SELECT ID, Name FROM " + m_strTable + " WHERE ID = @ID"));
			Assert.That(cmdByKey.ExecuteScalar(), Is.EqualTo(7));
			Assert.That(m_da.SelectCommandText(m_strTable).CommandText, Is.EqualTo("SELECT ID, Name, Amount FROM " + m_strTable));

			m_da.AddParameter("@ID", 7, true);
			m_da.AddParameter("@Name", "Seven");
			Assert.That(m_da.SelectCommandText(m_strTable).CommandText, Is.EqualTo("SELECT ID, Name FROM " + m_strTable));
			SqlCommand cmdDelete = m_da.DeleteCommandText(m_strTable);
			Assert.That(cmdDelete.CommandText, Is.EqualTo("DELETE FROM " + m_strTable + " WHERE ID = @ID"));
			Assert.That(cmdDelete.Parameters.Count, Is.EqualTo(1));
			Assert.That(cmdDelete.ExecuteNonQuery(), Is.EqualTo(1));
			m_da.Commit();
			Assert.That(CountFromOtherConnection(), Is.EqualTo(0));
		}

		[Test]
		public void ReadsServerClockAndSetsIsolationLevels()
		{
			DateTime dteServer = m_da.GetCurrentDateTime();
			Assert.That(dteServer, Is.EqualTo(DateTime.Now).Within(TimeSpan.FromMinutes(1)));
			m_da.SetIsolationLevelReadUnCommitted();
			m_da.SetIsolationLevelReadCommitted();
		}
	}
}
