// Stand-in for SQLiteWrapper's SQLiteBase: one SQLite database file, opened and closed on demand,
// that runs statements and returns query results as a DataTable. Only the members 010_BralaVel
// calls, over System.Data.SQLite.
using System.Data;
using System.Data.SQLite;

namespace SQLiteWrapper
{
    public class SQLiteBase
    {
        private SQLiteConnection m_cConn;

        public SQLiteBase(string csPath)
        {
            OpenDatabase(csPath);
        }

        public void OpenDatabase(string csPath)
        {
            CloseDatabase();
            m_cConn = new SQLiteConnection("Data Source=" + csPath + ";FailIfMissing=True");
            m_cConn.Open();
        }

        public void CloseDatabase()
        {
            if (m_cConn == null) return;
            m_cConn.Dispose();
            m_cConn = null;
        }

        public bool IsOpenedDatabase()
        {
            return m_cConn != null && m_cConn.State == ConnectionState.Open;
        }

        public void ExecuteNonQuery(string csQuery)
        {
            using (SQLiteCommand cCmd = new SQLiteCommand(csQuery, m_cConn))
                cCmd.ExecuteNonQuery();
        }

        public DataTable ExecuteQuery(string csQuery)
        {
            DataTable cTable = new DataTable();
            using (SQLiteDataAdapter cAdapter = new SQLiteDataAdapter(csQuery, m_cConn))
                cAdapter.Fill(cTable);
            return cTable;
        }
    }
}
