// Stands in for Microsoft SQL Server: listens on 127.0.0.1 at the given port and answers the
// TDS 7.4 requests of System.Data.SqlClient (PRELOGIN, LOGIN7, SQL batches, sp_executesql RPCs)
// by running their SQL on a SQLite database file.
//   SqlServer PORT DATABASE-FILE [SQL-SCRIPT run once when the database file is new]
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: SqlServer PORT DATABASE-FILE [SQL-SCRIPT]");
                return 2;
            }
            string connectionString = new SqliteConnectionStringBuilder { DataSource = args[1] }.ToString();
            bool created = !File.Exists(args[1]);
            if (created && args.Length > 2)
            {
                using (SqliteConnection db = new SqliteConnection(connectionString))
                using (SqliteCommand script = db.CreateCommand())
                {
                    db.Open();
                    script.CommandText = File.ReadAllText(args[2]);
                    script.ExecuteNonQuery();
                }
            }

            TcpListener listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + args[0] + " over " + args[1]);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new TdsSession(client, connectionString).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
