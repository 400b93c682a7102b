// SQL Server stand-in for the tests and examples: a small TDS 7.4 server on 127.0.0.1 that accepts
// any login and hands every statement to SQLite (Microsoft.Data.Sqlite), one database file per
// Initial Catalog in the folder it is given. It speaks as much TDS as System.Data.SqlClient uses
// here: PRELOGIN (no encryption), LOGIN7, SQL batches, RPC sp_executesql, transaction manager
// requests and attention. It is not SQL Server.
// Usage: dotnet SqlServer.dll <port> <database folder>
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
	public static class Program
	{
		public static void Main(string[] args)
		{
			int port = int.Parse(args[0]);
			string folder = args.Length > 1 ? args[1] : Directory.GetCurrentDirectory();
			Directory.CreateDirectory(folder);
			SQLitePCL.Batteries_V2.Init();

			TcpListener listener = new TcpListener(IPAddress.Loopback, port);
			listener.Start();
			Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," + port + ", databases in " + folder);
			int spid = 50;
			while (true)
			{
				TcpClient client = listener.AcceptTcpClient();
				client.NoDelay = true;
				TdsSession session = new TdsSession(client.GetStream(), folder, Interlocked.Increment(ref spid));
				new Thread(() =>
				{
					try { session.Run(); }
					catch (Exception ex) when (ex is IOException || ex is EndOfStreamException || ex is SocketException) { }
					catch (Exception ex) { Console.Error.WriteLine(ex); }
					finally { session.Dispose(); client.Close(); }
				}) { IsBackground = true }.Start();
			}
		}
	}
}
