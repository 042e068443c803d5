// Stand-in for the Jet engine behind the Access answer database (TEMP\ANS.MDB). Mono's own OleDb
// kills the process, so the program's configuration registers this factory and names it as the
// AccessProvider (see App.config beside this file). It takes the Jet connection string as it
// is, opens the file named by its Data Source with SQLite (Mono.Data.Sqlite), and ignores the Jet
// password. An .MDB here is therefore a SQLite file.
using System.Data;
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace JetOleDb
{
    public sealed class JetOleDbFactory : DbProviderFactory
    {
        public static readonly JetOleDbFactory Instance = new JetOleDbFactory();

        public override DbConnection CreateConnection() => new JetConnection();
        public override DbCommand CreateCommand() => new SqliteCommand();
    }

    /// <summary>A connection that reads a Jet connection string and opens its file with SQLite.</summary>
    public sealed class JetConnection : DbConnection
    {
        private readonly SqliteConnection inner = new SqliteConnection();
        private string jetConnectionString = "";

        public override string ConnectionString
        {
            get => jetConnectionString;
            set
            {
                jetConnectionString = value ?? "";
                var jet = new DbConnectionStringBuilder { ConnectionString = jetConnectionString };
                string file = jet.ContainsKey("Data Source") ? (string)jet["Data Source"] : "";
                inner.ConnectionString = "Data Source=" + file.Replace('\\', Path.DirectorySeparatorChar) + ";Version=3;FailIfMissing=True";
            }
        }

        public override string Database => inner.Database;
        public override string DataSource => inner.DataSource;
        public override string ServerVersion => inner.ServerVersion;
        public override ConnectionState State => inner.State;
        public override void ChangeDatabase(string databaseName) => inner.ChangeDatabase(databaseName);
        public override void Close() => inner.Close();
        public override void Open() => inner.Open();
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => inner.CreateCommand();

        /// <summary>Creates an empty answer database with the OAANS table the scorer fills.</summary>
        public static void CreateAnswerDatabase(string file)
        {
            SqliteConnection.CreateFile(file);
            using (var c = new SqliteConnection("Data Source=" + file + ";Version=3"))
            {
                c.Open();
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = "create table OAANS (ID text, ExamNo text, ExamID text, Score text)";
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
