using System.Configuration;
using System.Data;
using System.Data.Common;

namespace SYSAZAFunctions.DB
{
    public interface IDatabase
    {
        string sConnectionString { get; set; }
        void SetConnection();
        /// <summary>Runs one statement: a query gives its rows, anything else its affected count and no rows.</summary>
        void ExecSQL(string sSQL, out int mCount, out DataRowCollection oRows);
        void CloseConnection();
    }

    public static class DBFunction
    {
        public enum DBType { Access }

        public static IDatabase GetDBObject(DBType eType)
        {
            return new AccessDatabase();
        }
    }

    /// <summary>
    /// An Access (.mdb) database through the OLE DB provider: System.Data.OleDb, or the provider whose
    /// invariant name the program's appSettings give as AccessProvider. The Jet connection string
    /// ExamFlow builds is handed on as it is.
    /// </summary>
    public class AccessDatabase : IDatabase
    {
        private DbConnection oConnection;

        public string sConnectionString { get; set; }

        public void SetConnection()
        {
            oConnection = DbProviderFactories.GetFactory(ConfigurationManager.AppSettings["AccessProvider"] ?? "System.Data.OleDb").CreateConnection();
            oConnection.ConnectionString = sConnectionString;
            oConnection.Open();
        }

        public void ExecSQL(string sSQL, out int mCount, out DataRowCollection oRows)
        {
            using (DbCommand oCommand = oConnection.CreateCommand())
            {
                oCommand.CommandText = sSQL;
                DataTable oTable = new DataTable();
                if (sSQL.TrimStart().StartsWith("select", System.StringComparison.OrdinalIgnoreCase))
                {
                    using (DbDataReader oReader = oCommand.ExecuteReader())
                        oTable.Load(oReader);
                    mCount = oTable.Rows.Count;
                }
                else
                    mCount = oCommand.ExecuteNonQuery();
                oRows = oTable.Rows;
            }
        }

        public void CloseConnection()
        {
            if (oConnection != null)
                oConnection.Close();
            oConnection = null;
        }
    }
}
