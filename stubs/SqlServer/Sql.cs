// SQL Server types of result columns, SQLite values, the T-SQL the project sends that SQLite
// lacks, and the syscolumns/systypes catalog, for the SQL Server stand-in.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn
{
	public enum SqlKind { TinyInt, SmallInt, Int, BigInt, Bit, Real, Float, Decimal, DateTime, NVarChar, VarBinary }

	/// <summary>The SQL Server type a result column is sent as.</summary>
	public sealed class SqlType
	{
		static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF" };
		static readonly int[] XTypes = { 48, 52, 56, 127, 104, 59, 62, 106, 61, 231, 165 };

		public SqlKind Kind;
		public byte Precision = 18, Scale;
		public int MaxBytes = -1;

		public int XType { get { return XTypes[(int)Kind]; } }

		/// <summary>From the declared column type; for an expression, from its first value.</summary>
		public static SqlType Of(string declared, object firstValue)
		{
			SqlType t = new SqlType();
			string d = (declared ?? "").ToLowerInvariant();
			Match size = Regex.Match(d, @"\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)");
			if (d.Contains("bigint")) t.Kind = SqlKind.BigInt;
			else if (d.Contains("tinyint")) t.Kind = SqlKind.TinyInt;
			else if (d.Contains("smallint")) t.Kind = SqlKind.SmallInt;
			else if (d.Contains("int")) t.Kind = SqlKind.Int;
			else if (d.StartsWith("bit")) t.Kind = SqlKind.Bit;
			else if (d.StartsWith("decimal") || d.StartsWith("numeric") || d.Contains("money"))
			{
				t.Kind = SqlKind.Decimal;
				if (d.Contains("money")) { t.Precision = 19; t.Scale = 4; }
				if (size.Success) t.Precision = byte.Parse(size.Groups[1].Value);
				if (size.Groups[2].Success) t.Scale = byte.Parse(size.Groups[2].Value);
			}
			else if (d.StartsWith("real")) t.Kind = SqlKind.Real;
			else if (d.StartsWith("float") || d.StartsWith("double")) t.Kind = SqlKind.Float;
			else if (d.Contains("date") || d.Contains("time")) t.Kind = SqlKind.DateTime;
			else if (d.Contains("char") || d.Contains("text") || d.Contains("clob") || d.Contains("uniqueidentifier"))
			{
				t.Kind = SqlKind.NVarChar;
				if (size.Success && int.Parse(size.Groups[1].Value) <= 4000) t.MaxBytes = int.Parse(size.Groups[1].Value) * 2;
			}
			else if (d.Contains("binary") || d.Contains("image") || d.Contains("blob")) t.Kind = SqlKind.VarBinary;
			else if (firstValue is long) t.Kind = (long)firstValue >= int.MinValue && (long)firstValue <= int.MaxValue ? SqlKind.Int : SqlKind.BigInt;
			else if (firstValue is double) t.Kind = SqlKind.Float;
			else if (firstValue is byte[]) t.Kind = SqlKind.VarBinary;
			else if (firstValue is string && ParseDate(firstValue) != null) t.Kind = SqlKind.DateTime;
			else t.Kind = SqlKind.NVarChar;
			return t;
		}

		static DateTime? ParseDate(object value)
		{
			DateTime date;
			if (DateTime.TryParseExact(Convert.ToString(value, CultureInfo.InvariantCulture), DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
				return date;
			return null;
		}

		public void WriteTypeInfo(TokenWriter w, byte[] collation)
		{
			switch (Kind)
			{
				case SqlKind.TinyInt: w.Byte(0x26); w.Byte(1); break;
				case SqlKind.SmallInt: w.Byte(0x26); w.Byte(2); break;
				case SqlKind.Int: w.Byte(0x26); w.Byte(4); break;
				case SqlKind.BigInt: w.Byte(0x26); w.Byte(8); break;
				case SqlKind.Bit: w.Byte(0x68); w.Byte(1); break;
				case SqlKind.Real: w.Byte(0x6D); w.Byte(4); break;
				case SqlKind.Float: w.Byte(0x6D); w.Byte(8); break;
				case SqlKind.Decimal: w.Byte(0x6A); w.Byte(17); w.Byte(Precision); w.Byte(Scale); break;
				case SqlKind.DateTime: w.Byte(0x6F); w.Byte(8); break;
				case SqlKind.NVarChar: w.Byte(0xE7); w.UShort(MaxBytes < 0 ? 0xFFFF : MaxBytes); w.Bytes(collation); break;
				case SqlKind.VarBinary: w.Byte(0xA5); w.UShort(0xFFFF); break;
			}
		}

		public void WriteValue(TokenWriter w, object value)
		{
			CultureInfo inv = CultureInfo.InvariantCulture;
			DateTime? date = Kind == SqlKind.DateTime ? ParseDate(value) : null;
			if (value == null || (Kind == SqlKind.DateTime && date == null))
			{
				if (Kind == SqlKind.NVarChar && MaxBytes >= 0) w.UShort(0xFFFF);
				else if (Kind == SqlKind.NVarChar || Kind == SqlKind.VarBinary) w.Long(-1);
				else w.Byte(0);
				return;
			}
			switch (Kind)
			{
				case SqlKind.TinyInt: w.Byte(1); w.Byte((byte)Convert.ToInt64(value, inv)); break;
				case SqlKind.SmallInt: w.Byte(2); w.UShort((short)Convert.ToInt64(value, inv)); break;
				case SqlKind.Int: w.Byte(4); w.Int((int)Convert.ToInt64(value, inv)); break;
				case SqlKind.BigInt: w.Byte(8); w.Long(Convert.ToInt64(value, inv)); break;
				case SqlKind.Bit: w.Byte(1); w.Byte((byte)(Convert.ToDouble(value, inv) != 0 ? 1 : 0)); break;
				case SqlKind.Real: w.Byte(4); w.Bytes(BitConverter.GetBytes(Convert.ToSingle(value, inv))); break;
				case SqlKind.Float: w.Byte(8); w.Bytes(BitConverter.GetBytes(Convert.ToDouble(value, inv))); break;
				case SqlKind.Decimal:
				{
					decimal d = Math.Round(Convert.ToDecimal(value, inv), Scale, MidpointRounding.AwayFromZero);
					int[] bits = decimal.GetBits(decimal.Truncate(d * (decimal)Math.Pow(10, Scale)));
					int length = Precision <= 9 ? 5 : Precision <= 19 ? 9 : Precision <= 28 ? 13 : 17;
					byte[] magnitude = new byte[16];
					for (int i = 0; i < 3; i++)
						Buffer.BlockCopy(BitConverter.GetBytes(bits[i]), 0, magnitude, i * 4, 4);
					w.Byte((byte)length);
					w.Byte((byte)(d < 0 ? 0 : 1));
					w.Bytes(magnitude.AsSpan(0, length - 1).ToArray());
					break;
				}
				case SqlKind.DateTime:
				{
					DateTime dt = date.Value;
					w.Byte(8);
					w.Int((dt.Date - new DateTime(1900, 1, 1)).Days);
					w.Int((int)Math.Min(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3), 25919999));
					break;
				}
				default:
				{
					byte[] data = value as byte[] ?? Encoding.Unicode.GetBytes(value is double ? ((double)value).ToString("R", inv) : Convert.ToString(value, inv));
					if (MaxBytes >= 0) { w.UShort(data.Length); w.Bytes(data); break; }
					w.Long(data.Length);
					if (data.Length > 0) { w.Int(data.Length); w.Bytes(data); }
					w.Int(0);
					break;
				}
			}
		}
	}

	public static class SqlValues
	{
		public static object Read(sqlite3_stmt stmt, int column)
		{
			switch (raw.sqlite3_column_type(stmt, column))
			{
				case raw.SQLITE_INTEGER: return raw.sqlite3_column_int64(stmt, column);
				case raw.SQLITE_FLOAT: return raw.sqlite3_column_double(stmt, column);
				case raw.SQLITE_TEXT: return raw.sqlite3_column_text(stmt, column).utf8_to_string();
				case raw.SQLITE_BLOB: return raw.sqlite3_column_blob(stmt, column).ToArray();
				default: return null;
			}
		}

		public static void Bind(sqlite3_stmt stmt, int index, object value)
		{
			if (value == null) raw.sqlite3_bind_null(stmt, index);
			else if (value is bool) raw.sqlite3_bind_int64(stmt, index, (bool)value ? 1 : 0);
			else if (value is byte || value is short || value is int || value is long) raw.sqlite3_bind_int64(stmt, index, Convert.ToInt64(value));
			else if (value is float || value is double || value is decimal) raw.sqlite3_bind_double(stmt, index, Convert.ToDouble(value));
			else if (value is DateTime) raw.sqlite3_bind_text(stmt, index, ((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
			else if (value is byte[]) raw.sqlite3_bind_blob(stmt, index, (byte[])value);
			else raw.sqlite3_bind_text(stmt, index, Convert.ToString(value, CultureInfo.InvariantCulture));
		}
	}

	/// <summary>Splits a batch and rewrites the T-SQL that SQLite lacks.</summary>
	public static class SqlTranslator
	{
		/// <summary>Splits at ';' outside quotes and brackets; empty statements are dropped.</summary>
		public static List<string> Split(string text)
		{
			List<string> statements = new List<string>();
			StringBuilder current = new StringBuilder();
			char quote = '\0';
			foreach (char c in text)
			{
				if (quote != '\0') { if (c == quote) quote = '\0'; }
				else if (c == '\'' || c == '"') quote = c;
				else if (c == '[') quote = ']';
				else if (c == ';')
				{
					if (current.ToString().Trim().Length > 0) statements.Add(current.ToString());
					current.Clear();
					continue;
				}
				current.Append(c);
			}
			if (current.ToString().Trim().Length > 0) statements.Add(current.ToString());
			return statements;
		}

		public static string Translate(string sql, int tranCount)
		{
			RegexOptions ic = RegexOptions.IgnoreCase;
			sql = Regex.Replace(sql, @"@@TRANCOUNT\b", tranCount.ToString(), ic);
			sql = Regex.Replace(sql, @"\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')", ic);
			sql = Regex.Replace(sql, @"\bLEFT\s*\(", "T_LEFT(", ic);
			sql = Regex.Replace(sql, @"\bOBJECT_NAME\s*\(\s*([\w.]+)\s*\)", "(SELECT name FROM sqlite_master WHERE rowid = $1)", ic);
			Match top = Regex.Match(sql, @"\bSELECT\s+TOP\s+(\d+)\s+", ic);
			if (top.Success)
				sql = Regex.Replace(sql, @"\bSELECT\s+TOP\s+\d+\s+", "SELECT ", ic) + " LIMIT " + top.Groups[1].Value;
			return sql;
		}
	}

	/// <summary>The catalog DataAccess reads: systypes, and syscolumns over every table's columns in order.</summary>
	public static class SqlCatalog
	{
		public static void Install(SqliteConnection db)
		{
			db.CreateFunction("T_LEFT", (string s, long n) => s == null ? null : s.Substring(0, (int)Math.Min(s.Length, Math.Max(0, n))));
			db.CreateFunction("T_XTYPE", (string declared) => (long)SqlType.Of(declared, null).XType);
			StringBuilder types = new StringBuilder();
			foreach (SqlKind kind in Enum.GetValues(typeof(SqlKind)))
				types.Append(types.Length == 0 ? "" : ", ").Append("(" + new SqlType { Kind = kind }.XType + ", '" + kind.ToString().ToLowerInvariant() + "', 0)");
			using (SqliteCommand cmd = db.CreateCommand())
			{
				cmd.CommandText = "PRAGMA journal_mode = WAL; "
					+ "CREATE TEMP TABLE systypes (xtype INTEGER PRIMARY KEY, name TEXT, status INTEGER); "
					+ "INSERT INTO systypes VALUES " + types + "; "
					+ "CREATE TEMP VIEW syscolumns AS SELECT m.rowid AS id, p.name AS name, p.cid + 1 AS colid, T_XTYPE(p.type) AS xtype "
					+ "FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type IN ('table', 'view')";
				cmd.ExecuteNonQuery();
			}
		}
	}
}
