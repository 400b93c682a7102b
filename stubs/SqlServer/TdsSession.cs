// One client connection of the SQL Server stand-in: reads TDS messages, answers them with tokens,
// and runs the statements on this session's own SQLite connection.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn
{
	public sealed class TdsSession : IDisposable
	{
		const byte DONE_MORE = 0x01, DONE_ERROR = 0x02, DONE_COUNT = 0x10, DONE_ATTN = 0x20;
		static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

		readonly Stream m_stream;
		readonly string m_folder;
		readonly int m_spid;
		int m_packetSize = 4096;
		SqliteConnection m_db;
		int m_tranCount;
		long m_tranDescriptor;
		bool m_fmtOnly;

		public TdsSession(Stream stream, string folder, int spid)
		{
			m_stream = stream;
			m_folder = folder;
			m_spid = spid;
		}

		public void Dispose()
		{
			m_db?.Dispose();
		}

		public void Run()
		{
			while (true)
			{
				byte type, status;
				byte[] message = ReadMessage(out type, out status);
				if ((status & 0x08) != 0 && m_tranCount > 0)
					EndTransaction(false, new TokenWriter());
				TokenWriter w = new TokenWriter();
				switch (type)
				{
					case 0x12: PreLogin(w); break;
					case 0x10: Login(message, w); break;
					case 0x01: SqlBatch(message, w); break;
					case 0x03: Rpc(message, w); break;
					case 0x0E: TransactionRequest(message, w); break;
					case 0x06: w.Done(0xFD, DONE_ATTN, 0, 0); break;
					default: throw new IOException("unsupported TDS message type " + type);
				}
				Send(w.ToArray());
			}
		}

		byte[] ReadMessage(out byte type, out byte status)
		{
			MemoryStream body = new MemoryStream();
			byte[] header = new byte[8];
			do
			{
				ReadExactly(header, 8);
				type = header[0];
				status = header[1];
				int length = (header[2] << 8) | header[3];
				byte[] data = new byte[length - 8];
				ReadExactly(data, data.Length);
				body.Write(data, 0, data.Length);
			} while ((header[1] & 0x01) == 0);
			return body.ToArray();
		}

		void ReadExactly(byte[] buffer, int count)
		{
			int read = 0;
			while (read < count)
			{
				int n = m_stream.Read(buffer, read, count - read);
				if (n == 0) throw new EndOfStreamException();
				read += n;
			}
		}

		void Send(byte[] data)
		{
			int max = m_packetSize - 8, offset = 0;
			byte packetId = 1;
			do
			{
				int n = Math.Min(max, data.Length - offset);
				bool last = offset + n >= data.Length;
				byte[] packet = new byte[n + 8];
				packet[0] = 0x04;
				packet[1] = (byte)(last ? 0x01 : 0x00);
				packet[2] = (byte)((n + 8) >> 8);
				packet[3] = (byte)(n + 8);
				packet[4] = (byte)(m_spid >> 8);
				packet[5] = (byte)m_spid;
				packet[6] = packetId++;
				Buffer.BlockCopy(data, offset, packet, 8, n);
				m_stream.Write(packet, 0, packet.Length);
				offset += n;
			} while (offset < data.Length);
			m_stream.Flush();
		}

		void PreLogin(TokenWriter w)
		{
			// VERSION, ENCRYPTION (2: not supported, so no TLS), INSTOPT, THREADID, MARS.
			byte[][] options = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
			int offset = options.Length * 5 + 1;
			for (int i = 0; i < options.Length; i++)
			{
				w.Byte((byte)i);
				w.UShortBE(offset);
				w.UShortBE(options[i].Length);
				offset += options[i].Length;
			}
			w.Byte(0xFF);
			foreach (byte[] option in options)
				w.Bytes(option);
		}

		void Login(byte[] m, TokenWriter w)
		{
			m_packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)));
			string database = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2);
			if (database.Length == 0) database = "master";
			m_db = new SqliteConnection("Data Source=" + Path.Combine(m_folder, database + ".db"));
			m_db.Open();
			raw.sqlite3_busy_timeout(m_db.Handle, 30000);
			SqlCatalog.Install(m_db);

			w.EnvChange(1, w.BVarChar(database), w.BVarChar("master"));
			w.EnvChange(7, w.BVarByte(Collation), w.BVarByte(new byte[0]));
			w.EnvChange(4, w.BVarChar(m_packetSize.ToString()), w.BVarChar("4096"));
			TokenWriter ack = new TokenWriter();
			ack.Byte(1);
			ack.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
			ack.Bytes(ack.BVarChar("Microsoft SQL Server"));
			ack.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
			w.Byte(0xAD);
			w.UShort(ack.Length);
			w.Bytes(ack.ToArray());
			w.Done(0xFD, 0, 0, 0);
		}

		static int SkipAllHeaders(byte[] m)
		{
			return BitConverter.ToInt32(m, 0);
		}

		void SqlBatch(byte[] m, TokenWriter w)
		{
			int start = SkipAllHeaders(m);
			string sql = Encoding.Unicode.GetString(m, start, m.Length - start);
			RunStatements(sql, new Dictionary<string, object>(), w, false);
			if (w.Length == 0) w.Done(0xFD, 0, 0, 0);
		}

		void Rpc(byte[] m, TokenWriter w)
		{
			TdsReader r = new TdsReader(m, SkipAllHeaders(m));
			int nameLength = r.UShort();
			string procedure = nameLength == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "#" ) : r.UnicodeChars(nameLength);
			r.UShort();
			List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
			while (r.Position < m.Length)
			{
				string name = r.UnicodeChars(r.Byte());
				r.Byte();
				parameters.Add(new KeyValuePair<string, object>(name, r.TypedValue()));
			}

			if (!string.Equals(procedure, "sp_executesql", StringComparison.OrdinalIgnoreCase))
			{
				w.Error(2812, 62, 16, "Could not find stored procedure '" + procedure + "'.");
				w.Done(0xFE, DONE_ERROR, 0, 0);
				return;
			}
			Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
			for (int i = 2; i < parameters.Count; i++)
				values[parameters[i].Key] = parameters[i].Value;
			bool ok = RunStatements((string)parameters[0].Value, values, w, true);
			w.Byte(0x79);
			w.Int(ok ? 0 : -6);
			w.Done(0xFE, (ushort)(ok ? 0 : DONE_ERROR), 0, 0);
		}

		void TransactionRequest(byte[] m, TokenWriter w)
		{
			int request = BitConverter.ToUInt16(m, SkipAllHeaders(m));
			if (request == 5) BeginTransaction(w);
			else if (request == 7) EndTransaction(true, w);
			else if (request == 8) EndTransaction(false, w);
			w.Done(0xFD, 0, 0, 0);
		}

		void BeginTransaction(TokenWriter w)
		{
			if (m_tranCount++ > 0) return;
			Exec("BEGIN");
			m_tranDescriptor++;
			w.EnvChange(8, w.BVarByte(BitConverter.GetBytes(m_tranDescriptor)), w.BVarByte(new byte[0]));
		}

		void EndTransaction(bool commit, TokenWriter w)
		{
			if (m_tranCount == 0) return;
			if (commit && --m_tranCount > 0) return;
			m_tranCount = 0;
			Exec(commit ? "COMMIT" : "ROLLBACK");
			w.EnvChange((byte)(commit ? 9 : 10), w.BVarByte(new byte[0]), w.BVarByte(BitConverter.GetBytes(m_tranDescriptor)));
		}

		void Exec(string sql)
		{
			using (SqliteCommand cmd = m_db.CreateCommand())
			{
				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
			}
		}

		/// <summary>Runs each statement of the text; false once one fails (the rest are skipped).</summary>
		bool RunStatements(string text, Dictionary<string, object> values, TokenWriter w, bool inProc)
		{
			List<string> statements = SqlTranslator.Split(text);
			byte doneToken = (byte)(inProc ? 0xFF : 0xFD);
			for (int s = 0; s < statements.Count; s++)
			{
				ushort more = (ushort)(inProc || s < statements.Count - 1 ? DONE_MORE : 0);
				string statement = statements[s].Trim();
				string upper = statement.ToUpperInvariant();
				try
				{
					if (upper.StartsWith("SET "))
					{
						if (upper.Replace(" ", "") == "SETFMTONLYON") m_fmtOnly = true;
						if (upper.Replace(" ", "") == "SETFMTONLYOFF") m_fmtOnly = false;
						w.Done(doneToken, more, 0, 0);
					}
					else if (upper.StartsWith("BEGIN TRAN"))
					{
						BeginTransaction(w);
						w.Done(doneToken, more, 0, 0);
					}
					else if (upper.StartsWith("COMMIT") || upper.StartsWith("ROLLBACK"))
					{
						EndTransaction(upper.StartsWith("COMMIT"), w);
						w.Done(doneToken, more, 0, 0);
					}
					else
						Execute(SqlTranslator.Translate(statement, m_tranCount), values, w, doneToken, more);
				}
				catch (SqlError e)
				{
					w.Error(e.Number, 1, e.Class, e.Message);
					w.Done(doneToken, (ushort)((inProc ? DONE_MORE : 0) | DONE_ERROR), 0, 0);
					return false;
				}
			}
			return true;
		}

		void Execute(string sql, Dictionary<string, object> values, TokenWriter w, byte doneToken, ushort more)
		{
			sqlite3 db = m_db.Handle;
			sqlite3_stmt stmt;
			if (raw.sqlite3_prepare_v2(db, sql, out stmt) != raw.SQLITE_OK)
				throw SqlError.From(db);
			try
			{
				for (int i = 1; i <= raw.sqlite3_bind_parameter_count(stmt); i++)
				{
					string name = raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string();
					object value;
					if (name == null || !values.TryGetValue(name, out value))
						throw new SqlError(137, 15, "Must declare the scalar variable \"" + name + "\".");
					SqlValues.Bind(stmt, i, value);
				}
				int columns = raw.sqlite3_column_count(stmt);
				int rc = raw.sqlite3_step(stmt);
				if (rc != raw.SQLITE_ROW && rc != raw.SQLITE_DONE)
					throw SqlError.From(db);
				string verb = sql.TrimStart().Split(' ', '\t', '\r', '\n')[0].ToUpperInvariant();
				if (columns == 0)
				{
					bool dml = verb == "INSERT" || verb == "UPDATE" || verb == "DELETE";
					ushort command = (ushort)(verb == "INSERT" ? 0xC3 : verb == "DELETE" ? 0xC4 : verb == "UPDATE" ? 0xC5 : 0);
					w.Done(doneToken, (ushort)(more | (dml ? DONE_COUNT : 0)), command, dml ? raw.sqlite3_changes(db) : 0);
					return;
				}

				SqlType[] types = new SqlType[columns];
				w.Byte(0x81);
				w.UShort(columns);
				for (int c = 0; c < columns; c++)
				{
					types[c] = SqlType.Of(raw.sqlite3_column_decltype(stmt, c).utf8_to_string(), rc == raw.SQLITE_ROW ? SqlValues.Read(stmt, c) : null);
					w.Int(0);
					w.UShort(0x0009);
					types[c].WriteTypeInfo(w, Collation);
					w.Bytes(w.BVarChar(raw.sqlite3_column_name(stmt, c).utf8_to_string() ?? ""));
				}
				long rows = 0;
				while (rc == raw.SQLITE_ROW && !m_fmtOnly)
				{
					w.Byte(0xD1);
					for (int c = 0; c < columns; c++)
						types[c].WriteValue(w, SqlValues.Read(stmt, c));
					rows++;
					rc = raw.sqlite3_step(stmt);
				}
				if (rc != raw.SQLITE_ROW && rc != raw.SQLITE_DONE)
					throw SqlError.From(db);
				w.Done(doneToken, (ushort)(more | DONE_COUNT), 0xC1, rows);
			}
			finally
			{
				raw.sqlite3_finalize(stmt);
			}
		}
	}

	/// <summary>An error as SQL Server numbers it, sent as an ERROR token.</summary>
	public sealed class SqlError : Exception
	{
		public readonly int Number;
		public readonly byte Class;

		public SqlError(int number, byte errorClass, string message) : base(message)
		{
			Number = number;
			Class = errorClass;
		}

		public static SqlError From(sqlite3 db)
		{
			string message = raw.sqlite3_errmsg(db).utf8_to_string();
			int code = raw.sqlite3_extended_errcode(db);
			if (code == raw.SQLITE_CONSTRAINT_PRIMARYKEY || code == raw.SQLITE_CONSTRAINT_UNIQUE)
				return new SqlError(2627, 14, "Violation of PRIMARY KEY or UNIQUE constraint: " + message + ". Cannot insert duplicate key.");
			if (message.StartsWith("no such table"))
				return new SqlError(208, 16, "Invalid object name: " + message + ".");
			return new SqlError(102, 15, message);
		}
	}
}
