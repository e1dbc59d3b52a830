// Stand-in for System.Data.OleDb and the Jet engine, for Mono, whose OleDb throws NotImplementedException.
// It holds only the members that the toolkit calls. The connection string's Data Source names a SQLite file,
// which must exist as a Jet database must; the SQL goes to SQLite through Mono.Data.Sqlite, with parameters
// bound by position as OLE DB binds them (? and @name alike); SQLite errors come out as OleDbException.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data
{
    public enum CommandBehavior
    {
        SingleResult = 1
    }
}

namespace System.Data.OleDb
{
    public enum OleDbType
    {
        BSTR = 8
    }

    public sealed class OleDbException : Exception
    {
        internal OleDbException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    public sealed class OleDbConnection : IDisposable
    {
        private readonly string fichier;

        internal SqliteConnection Sqlite;

        public OleDbConnection(string connectionString)
        {
            DbConnectionStringBuilder chaine = new DbConnectionStringBuilder();
            chaine.ConnectionString = connectionString;
            object source;
            fichier = chaine.TryGetValue("Data Source", out source) ? (string)source : null;
        }

        public void Open()
        {
            if (!File.Exists(fichier))
                throw new OleDbException("Fichier introuvable : " + fichier, null);
            SqliteConnectionStringBuilder chaine = new SqliteConnectionStringBuilder();
            chaine.DataSource = fichier;
            Sqlite = new SqliteConnection(chaine.ToString());
            try
            {
                Sqlite.Open();
            }
            catch (SqliteException e)
            {
                throw new OleDbException(e.Message, e);
            }
        }

        public void Close()
        {
            if (Sqlite != null)
                Sqlite.Close();
            Sqlite = null;
        }

        public void Dispose()
        {
            Close();
        }
    }

    public sealed class OleDbParameter
    {
        public string ParameterName { get; set; }

        public OleDbType OleDbType { get; set; }

        public int Size { get; set; }

        public string SourceColumn { get; set; }

        public object Value { get; set; }
    }

    public sealed class OleDbParameterCollection
    {
        internal readonly List<OleDbParameter> Liste = new List<OleDbParameter>();

        public OleDbParameter Add(OleDbParameter value)
        {
            Liste.Add(value);
            return value;
        }

        public OleDbParameter AddWithValue(string parameterName, object value)
        {
            OleDbParameter parametre = new OleDbParameter();
            parametre.ParameterName = parameterName;
            parametre.Value = value;
            return Add(parametre);
        }
    }

    public sealed class OleDbCommand : IDisposable
    {
        private readonly OleDbParameterCollection parametres = new OleDbParameterCollection();

        public OleDbConnection Connection { get; set; }

        public string CommandText { get; set; }

        public OleDbParameterCollection Parameters
        {
            get { return parametres; }
        }

        public int ExecuteNonQuery()
        {
            return Executer(c => c.ExecuteNonQuery());
        }

        public object ExecuteScalar()
        {
            return Executer(c => c.ExecuteScalar());
        }

        /// <summary>SQLite runs the one statement given, so there is one result, as SingleResult asks.</summary>
        public OleDbDataReader ExecuteReader(CommandBehavior behavior)
        {
            return Executer(c => new OleDbDataReader(c.ExecuteReader()));
        }

        /// <summary>
        /// This does nothing in this stub, whereas disposing a real OleDbCommand releases its
        /// resources.
        /// </summary>
        public void Dispose()
        {
        }

        private T Executer<T>(Func<SqliteCommand, T> action)
        {
            // When Connection is unset, unopened or closed, this throws NullReferenceException,
            // whereas the real OleDbCommand throws InvalidOperationException.
            SqliteCommand commande = Connection.Sqlite.CreateCommand();
            // Each ? or @name outside a quoted literal becomes a positional ?, bound in the order added.
            commande.CommandText = Regex.Replace(CommandText, @"'[^']*'|\?|@\w+", m => m.Value[0] == '\'' ? m.Value : "?");
            foreach (OleDbParameter parametre in parametres.Liste)
                commande.Parameters.Add(new SqliteParameter { Value = parametre.Value ?? DBNull.Value });
            try
            {
                return action(commande);
            }
            catch (SqliteException e)
            {
                throw new OleDbException(e.Message, e);
            }
        }
    }

    public sealed class OleDbDataReader
    {
        private readonly SqliteDataReader lecteur;

        internal OleDbDataReader(SqliteDataReader lecteur)
        {
            this.lecteur = lecteur;
        }

        public bool Read()
        {
            return lecteur.Read();
        }

        public string GetString(int ordinal)
        {
            return lecteur.GetString(ordinal);
        }

        public void Close()
        {
            lecteur.Close();
        }
    }
}
