// Stand-in for Microsoft SQL Server: a small TDS server that lets the project's System.Data.SqlClient
// code (Mono 6.8) run unchanged. Each client connection gets its own thread and its own MariaDB
// session (MySqlConnector); every statement is handed to MariaDB, translated where T-SQL differs
// (TSql.cs), and the results go back as SQL Server would send them.
//
// Run:  dotnet stubs/SqlServer/bin/Debug/SqlServer.dll   (127.0.0.1:1433, MariaDB on 127.0.0.1:3306 as root;
//       sessions in sql_mode STRICT_TRANS_TABLES,NO_ENGINE_SUBSTITUTION,NO_BACKSLASH_ESCAPES)
//       env TDS_LOG=1 prints one line per statement to stderr.
//
// What db/*.sql authors need to know:
//  * Logins: any user/password is accepted, and so is Integrated Security=SSPI whenever the client gets
//    as far as sending its SSPI data (under Mono that needs the Debian package gss-ntlmssp and
//    NTLM_USER_FILE naming a file with one line DOMAIN:user:password; without them Mono fails in its
//    own GSSAPI call before it sends the login). The login's database (Initial Catalog / database=)
//    is the MariaDB database of that name (case does not matter: lower_case_table_names=1).
//  * Stored procedures are MariaDB procedures, called as CALL name(...). The caller's parameters are
//    matched by name, without '@' and ignoring case: @ClubID -> ClubID (or p_ClubID, to keep a
//    parameter apart from a column of the same name). SqlClient Input -> IN; Output/InputOutput ->
//    OUT/INOUT (the value is sent back in the caller's declared type). A procedure parameter the
//    caller does not send gets NULL; a caller parameter the procedure lacks is error 8145.
//    Beware: inside a MariaDB procedure a parameter hides a column of the same name (WHERE ID = ID is
//    always true): qualify the column (t.ID = ID) or name the parameter p_ID.
//  * Return values (SqlParameter with Direction ReturnValue, e.g. "RETURN_VALUE"): declare an
//    OUT parameter named RETURN_VALUE of type INT (anywhere in the list) and SET it in the body:
//        CREATE PROCEDURE Shop_AddProduct(IN IndexID INT, IN Name VARCHAR(50), OUT RETURN_VALUE INT)
//        BEGIN INSERT INTO Products(IndexID, Name) VALUES (IndexID, Name); SET RETURN_VALUE = LAST_INSERT_ID(); END
//    It goes back as the procedure's return status (NULL or absent -> 0), never as an output parameter.
//  * Errors: SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '...' arrives as SqlException number 50000;
//    add MYSQL_ERRNO = n (n >= 50000) to choose the number. MariaDB errors map to SQL Server numbers:
//    duplicate key 2627, foreign key 547, unknown table 208, unknown column 207, syntax 102, NULL 515,
//    too long 8152, missing procedure 2812; the rest 50000. An error never closes the connection.
//  * Column types as the client sees them: INT/SMALLINT/BIGINT as such; TINYINT UNSIGNED -> tinyint
//    (byte; a signed TINYINT works too but wraps negatives); TINYINT(1), BOOLEAN or BIT(1) -> bit
//    (bool), so never TINYINT(1) for a byte value; DECIMAL(p,s) -> decimal (DECIMAL(19,4) for money);
//    FLOAT -> real, DOUBLE -> float (prefer DOUBLE: a FLOAT column in a SqlCommandBuilder WHERE may
//    not compare equal); DATETIME/TIMESTAMP/DATE -> datetime (DATETIME(3) keeps milliseconds, plain
//    DATETIME drops them); TIME -> time; CHAR/VARCHAR/TEXT -> nvarchar (string; use LONGTEXT or
//    MEDIUMTEXT for text/ntext, TEXT holds only 64 KB); BLOB types/VARBINARY -> varbinary (byte[];
//    LONGBLOB for image); CHAR(36) or UUID -> uniqueidentifier (Guid), so CHAR(36) for GUIDs only.
//    AUTO_INCREMENT columns are identity columns; PRIMARY KEY columns are the key for
//    SqlCommandBuilder/FillSchema (a key column must be in the SELECT list: no hidden key columns).
//    Integer expressions (COUNT(*), SUM of integers, LAST_INSERT_ID()) come back as int.
//  * Row counts: UPDATE counts matched rows (as SQL Server does), not only changed ones.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        public const string MariaDb = "Server=127.0.0.1;Port=3306;User ID=root";
        public const string SqlMode = "STRICT_TRANS_TABLES,NO_ENGINE_SUBSTITUTION,NO_BACKSLASH_ESCAPES";
        public static readonly string ServerName = "localhost";
        static readonly bool Logging = Environment.GetEnvironmentVariable("TDS_LOG") == "1";
        static readonly object LogLock = new();

        static void Main()
        {
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
            const int port = 1433;
            var listeners = new List<TcpListener>();
            foreach (var address in new[] { IPAddress.Loopback, IPAddress.IPv6Loopback })
            {
                try { var l = new TcpListener(address, port); l.Start(); listeners.Add(l); }
                catch (SocketException e) when (address != IPAddress.Loopback) { Log($"not listening on {address}: {e.Message}"); }
            }
            foreach (var l in listeners) new Thread(() => Accept(l)) { IsBackground = true }.Start();
            Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, MariaDB {MariaDb}");
            Thread.Sleep(Timeout.Infinite);
        }

        static void Accept(TcpListener l)
        {
            while (true)
            {
                try
                {
                    var c = l.AcceptTcpClient();
                    c.NoDelay = true;
                    new Thread(() => new Session(c).Run()) { IsBackground = true }.Start();
                }
                catch (SocketException e) { Log($"accept: {e.Message}"); }
            }
        }

        public static void Log(string line)
        {
            if (!Logging) return;
            lock (LogLock) Console.Error.WriteLine(line.Length > 2000 ? line.Substring(0, 2000) + "..." : line);
        }
    }
}
