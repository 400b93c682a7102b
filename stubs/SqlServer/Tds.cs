// TDS token writing and RPC parameter reading for the SQL Server stand-in.
using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
	public sealed class TokenWriter
	{
		readonly MemoryStream m_buffer = new MemoryStream();

		public int Length { get { return (int)m_buffer.Length; } }
		public byte[] ToArray() { return m_buffer.ToArray(); }
		public void Byte(byte b) { m_buffer.WriteByte(b); }
		public void Bytes(byte[] b) { m_buffer.Write(b, 0, b.Length); }
		public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
		public void UShortBE(int v) { Byte((byte)(v >> 8)); Byte((byte)v); }
		public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
		public void Long(long v) { Bytes(BitConverter.GetBytes(v)); }

		public byte[] BVarChar(string s)
		{
			byte[] chars = Encoding.Unicode.GetBytes(s);
			byte[] b = new byte[chars.Length + 1];
			b[0] = (byte)s.Length;
			Buffer.BlockCopy(chars, 0, b, 1, chars.Length);
			return b;
		}

		public byte[] BVarByte(byte[] value)
		{
			byte[] b = new byte[value.Length + 1];
			b[0] = (byte)value.Length;
			Buffer.BlockCopy(value, 0, b, 1, value.Length);
			return b;
		}

		public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
		{
			Byte(0xE3);
			UShort(1 + newValue.Length + oldValue.Length);
			Byte(type);
			Bytes(newValue);
			Bytes(oldValue);
		}

		/// <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
		public void Done(byte token, ushort status, ushort command, long rowCount)
		{
			Byte(token);
			UShort(status);
			UShort(command);
			Long(rowCount);
		}

		public void Error(int number, byte state, byte errorClass, string message)
		{
			byte[] text = Encoding.Unicode.GetBytes(message);
			byte[] server = BVarChar("SQLSERVER-STANDIN");
			Byte(0xAA);
			UShort(4 + 1 + 1 + 2 + text.Length + server.Length + 1 + 4);
			Int(number);
			Byte(state);
			Byte(errorClass);
			UShort(message.Length);
			Bytes(text);
			Bytes(server);
			Byte(0);
			Int(1);
		}
	}

	/// <summary>Reads RPC parameters: TYPE_INFO followed by the value, NULL as null.</summary>
	public sealed class TdsReader
	{
		readonly byte[] m_data;
		public int Position;

		public TdsReader(byte[] data, int position)
		{
			m_data = data;
			Position = position;
		}

		public byte Byte() { return m_data[Position++]; }
		public int UShort() { Position += 2; return BitConverter.ToUInt16(m_data, Position - 2); }
		public int Int() { Position += 4; return BitConverter.ToInt32(m_data, Position - 4); }
		public long Long() { Position += 8; return BitConverter.ToInt64(m_data, Position - 8); }

		public byte[] Bytes(int count)
		{
			byte[] b = new byte[count];
			Buffer.BlockCopy(m_data, Position, b, 0, count);
			Position += count;
			return b;
		}

		public string UnicodeChars(int count) { return Encoding.Unicode.GetString(Bytes(count * 2)); }

		public object TypedValue()
		{
			byte type = Byte();
			switch (type)
			{
				case 0x26: // INTN
				{
					Byte();
					int length = Byte();
					if (length == 0) return null;
					byte[] b = Bytes(length);
					return length == 1 ? b[0] : length == 2 ? BitConverter.ToInt16(b, 0) : length == 4 ? BitConverter.ToInt32(b, 0) : (object)BitConverter.ToInt64(b, 0);
				}
				case 0x68: // BITN
					Byte();
					return Byte() == 0 ? null : (object)(Byte() != 0);
				case 0x6D: // FLTN
				{
					Byte();
					int length = Byte();
					if (length == 0) return null;
					byte[] b = Bytes(length);
					return length == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
				}
				case 0x6E: // MONEYN
				{
					Byte();
					int length = Byte();
					if (length == 0) return null;
					long raw = length == 4 ? Int() : ((long)Int() << 32) | (uint)Int();
					return raw / 10000m;
				}
				case 0x6A: // DECIMALN
				case 0x6C: // NUMERICN
				{
					Byte();
					Byte();
					byte scale = Byte();
					int length = Byte();
					if (length == 0) return null;
					bool positive = Byte() == 1;
					byte[] magnitude = new byte[16];
					Buffer.BlockCopy(Bytes(length - 1), 0, magnitude, 0, length - 1);
					return new decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), !positive, scale);
				}
				case 0x6F: // DATETIMN
				{
					Byte();
					int length = Byte();
					if (length == 0) return null;
					if (length == 4)
						return new DateTime(1900, 1, 1).AddDays(UShort()).AddMinutes(UShort());
					int days = Int();
					uint ticks = (uint)Int();
					return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0));
				}
				case 0x2A: // DATETIME2N
				{
					int scale = Byte();
					int length = Byte();
					if (length == 0) return null;
					byte[] time = new byte[8];
					Buffer.BlockCopy(Bytes(length - 3), 0, time, 0, length - 3);
					byte[] date = Bytes(3);
					long units = BitConverter.ToInt64(time, 0);
					return new DateTime(1, 1, 1).AddDays(date[0] | date[1] << 8 | date[2] << 16).AddTicks(units * (long)Math.Pow(10, 7 - scale));
				}
				case 0xE7: // NVARCHAR
				case 0xEF: // NCHAR
				case 0xA7: // BIGVARCHAR
				case 0xAF: // BIGCHAR
				case 0xA5: // BIGVARBINARY
				case 0xAD: // BIGBINARY
				{
					int maxLength = UShort();
					bool text = type != 0xA5 && type != 0xAD;
					if (text) Bytes(5);
					byte[] value = maxLength == 0xFFFF ? PartiallyLengthPrefixed() : VarLength();
					if (value == null || !text) return value;
					return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(value) : Encoding.Latin1.GetString(value);
				}
				case 0x24: // GUIDTYPE
				{
					Byte();
					int length = Byte();
					return length == 0 ? null : new Guid(Bytes(16)).ToString();
				}
				default:
					throw new SqlError(8009, 16, "The stand-in does not take parameters of TDS type 0x" + type.ToString("X2") + ".");
			}
		}

		byte[] VarLength()
		{
			int length = UShort();
			return length == 0xFFFF ? null : Bytes(length);
		}

		byte[] PartiallyLengthPrefixed()
		{
			if (Long() == -1) return null;
			MemoryStream value = new MemoryStream();
			for (int chunk = Int(); chunk != 0; chunk = Int())
				value.Write(Bytes(chunk), 0, chunk);
			return value.ToArray();
		}
	}
}
