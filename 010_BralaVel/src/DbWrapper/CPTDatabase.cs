/*
 * Wraps a SQLiteBase handle on the file ptData.s3db in the application's base directory. A caller
 * constructs an instance, calls InitDb, which creates the handle only if the file exists, then
 * OpenDbConnection, then ExecuteNonQuery or ExecuteQuery, and finally CloseDbConnection. Each
 * method catches its own exceptions, logs them with PTLogSupp.WriteLogException and shows a
 * MessageBox. Failure comes back as a false or null return instead of an exception, and
 * ExecuteNonQuery returns nothing to its caller.
 */
namespace BralaVel.DbWrapper
{
    using SQLiteWrapper;
    using System.Data;
    using System.Windows;
    using BralaVel.Utility;

    public class CPTDatabase
    {

        /// <summary>
        /// Null until InitDb succeeds, and each method after it checks it before use; it is public,
        /// so callers can also reach the wrapper directly.
        /// </summary>
        public SQLiteBase m_cDbArchive;
        /// <summary>
        /// Full file path, set once in the constructor and used both for the existence check and
        /// for opening.
        /// </summary>
        private string m_csDb = string.Empty;


        public CPTDatabase()
        {
            m_csDb = GetConnString();
        }



        public string GetConnString()
        {
            // The file name is appended directly, so the path relies on BaseDirectory ending with
            // a directory separator, as it normally does.
            string strConn = System.AppDomain.CurrentDomain.BaseDirectory;
            return strConn + "ptData.s3db";
        }

        //---------------------------------------------------------------------
        // inizializzaione della classe di connessione al db

        public bool InitDb()
        {
            // Never creates the database: a missing file returns false, which the manager methods
            // turn into INVALID_DB.
            try
            {
                // verifico se il db esiste
                if (System.IO.File.Exists(m_csDb))
                {
                    //  se esiste inizializzo la istanza del database vuota
                    m_cDbArchive = new SQLiteBase(m_csDb);
                }
                else return false;

                return true;
            }
            catch (System.Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore inizializzazione db:" + ex.Message);
                return false;
            }
        }

        //---------------------------------------------------------------------
        //  Verifico se il database è aperto o no

        public bool IsOpenedDbConnection()
        {
            
            // False when InitDb never created the handle; otherwise it returns whatever the
            // wrapper reports.
            if ( m_cDbArchive != null )
                return m_cDbArchive.IsOpenedDatabase();

            return false;
        }

        //---------------------------------------------------------------------
        //  Apre la connessione al database

        public bool OpenDbConnection()
        {
            try
            {
                // Closes before opening, so calling this on an instance that is already open
                // reopens it; a null handle means InitDb was skipped or failed.
                System.Diagnostics.Debug.Assert(m_cDbArchive != null);
                if (m_cDbArchive == null)
                {
                    MessageBox.Show("Impossibile trovare una istanza valida di database, riavviare il programma");
                    return false;
                }

                // chiudo il db se era aperto
                m_cDbArchive.CloseDatabase();
                // lo apro
                m_cDbArchive.OpenDatabase(m_csDb);

                return true;
            }
            catch (System.Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message);
                return false;
            }
        }

        //---------------------------------------------------------------------
        // esegui una query di una stringa che non dovrà restituire una tabella

        public void ExecuteNonQuery(string query)
        {

            try
            {
                System.Diagnostics.Debug.Assert(m_cDbArchive != null);
                if (m_cDbArchive == null)
                {
                    MessageBox.Show("Impossibile trovare una istanza valida di database, riavviare il programma");
                    return;
                }

                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(query));
                // Null or empty SQL is rejected with a message, but the void return gives the
                // caller no sign of it.
                if (string.IsNullOrEmpty(query))
                {
                    MessageBox.Show("Query non definita");
                    return;
                }

                m_cDbArchive.ExecuteNonQuery(query);
            }
            catch (System.Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message);
            }
        }

        //---------------------------------------------------------------------
        // esegui una query di una stringa che dovrà restituire una tabella

        public DataTable ExecuteQuery(string query)
        {
            try
            {
                System.Diagnostics.Debug.Assert(m_cDbArchive != null);
                if (m_cDbArchive == null)
                {
                    MessageBox.Show("Impossibile trovare una istanza valida di database, riavviare il programma");
                    return null;
                }
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(query));
                if (string.IsNullOrEmpty(query))
                {
                    MessageBox.Show("Query non definita");
                    return null;
                }

                // Null signals any failure; callers that read Rows directly will throw on it,
                // which in CPTLogMngr lands in their own catch.
                return m_cDbArchive.ExecuteQuery(query);
            }
            catch (System.Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message);
                return null;
            }
        }


        //---------------------------------------------------------------------
        //  Chiude la connessione al database

        public bool CloseDbConnection()
        {
            try
            {
                // Returns false only when there is no handle or closing throws, so it can follow a
                // failed open.
                System.Diagnostics.Debug.Assert(m_cDbArchive != null);
                if (m_cDbArchive == null)
                {
                    MessageBox.Show("Impossibile trovare una istanza valida di database, riavviare il programma");
                    return false;
                }

                // chiudo il db
                m_cDbArchive.CloseDatabase();

                return true;
            }
            catch (System.Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message);
                return false;
            }
        }
    }
}
