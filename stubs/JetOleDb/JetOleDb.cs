// Stand-in for the Microsoft Jet OLE DB 4.0 provider (System.Data.OleDb with Provider=Microsoft.Jet.OLEDB.4.0),
// which mono lacks ("OleDb is not implemented"). The classes sit in the GLOBAL namespace, so the parts' code that
// names OleDbConnection etc. under "using System.Data.OleDb" binds to them unchanged; OleDbType stays the real one of
// System.Data, OleDbSchemaGuid is declared here too because mono's holds only empty GUIDs. The Data Source of the Jet connection string is opened as an SQLite file
// through Mono.Data.Sqlite; the Jet SQL is turned into SQLite SQL by JetSql.cs, and values come back typed after the
// declared column types as Jet gives them. Only the members the parts call.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;

// The OLE DB schema rowset GUIDs that the parts ask GetOleDbSchemaTable for.
public static class OleDbSchemaGuid
{
    public static readonly Guid Tables = new Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d");
    public static readonly Guid Columns = new Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d");
    public static readonly Guid Indexes = new Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d");
    public static readonly Guid Primary_Keys = new Guid("c8b5222c-5cf3-11ce-ade5-00aa0044773d");
    public static readonly Guid Procedures = new Guid("c8b52224-5cf3-11ce-ade5-00aa0044773d");
}

public sealed class OleDbException : DbException
{
    /// <summary>
    /// Each error gets the same fixed HResult and the SQLite message; the real OleDbException also
    /// carries an Errors collection of the provider's errors, which this one lacks.
    /// </summary>
    public OleDbException(string message, Exception inner = null) : base(message, inner) { HResult = unchecked((int)0x80004005); }
}

public sealed class OleDbConnection : DbConnection
{
    SqliteConnection conn;
    string connString = "";

    public OleDbConnection() { }
    public OleDbConnection(string connectionString) { connString = connectionString ?? ""; }

    /// <summary>
    /// The string can be changed while the connection is open, where the real OleDbConnection
    /// throws InvalidOperationException; the open SQLite file stays the one named at Open.
    /// </summary>
    public override string ConnectionString { get => connString; set => connString = value ?? ""; }
    public override string Database => "";
    public override string DataSource
    {
        get
        {
            var b = new DbConnectionStringBuilder { ConnectionString = connString };
            return b.TryGetValue("Data Source", out var v) ? Convert.ToString(v) : "";
        }
    }
    public override string ServerVersion => "04.00.0000";
    public override ConnectionState State => conn == null ? ConnectionState.Closed : ConnectionState.Open;
    internal SqliteConnection Inner => conn;

    public override void Open()
    {
        if (conn != null) throw new InvalidOperationException("The connection is already open.");
        string path = DataSource.Replace('\\', '/');
        if (path.Length == 0 || !File.Exists(path)) throw new OleDbException("Could not find file '" + DataSource + "'.");
        JetSql.RegisterFunctions();
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path, DefaultTimeout = 30 }.ToString());
        try { c.Open(); }
        catch (Exception e) { c.Dispose(); throw new OleDbException(e.Message, e); }
        conn = c;
        OnStateChange(new StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open));
    }

    public override void Close()
    {
        if (conn == null) return;
        conn.Dispose();
        conn = null;
        OnStateChange(new StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed));
    }

    /// <summary>
    /// BeginTransaction always throws here, unlike the real connection, which starts a Jet
    /// transaction.
    /// </summary>
    protected override DbTransaction BeginDbTransaction(IsolationLevel level) => throw new NotSupportedException();

    public override void ChangeDatabase(string databaseName) => throw new NotSupportedException();
    public new OleDbCommand CreateCommand() => new OleDbCommand { Connection = this };
    protected override DbCommand CreateDbCommand() => CreateCommand();

    // Jet's schema rowsets, from sqlite_master and PRAGMA: Tables, Columns, Indexes, Primary_Keys, Procedures.
    public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
    {
        if (conn == null) throw new InvalidOperationException("The connection is closed.");
        return JetSql.SchemaTable(conn, schema, restrictions ?? new object[0]);
    }

    public override DataTable GetSchema(string collectionName) => GetSchema(collectionName, null);
    /// <summary>
    /// Only Tables, Columns and Indexes are served; the real connection also answers collections
    /// such as MetaDataCollections and Views.
    /// </summary>
    public override DataTable GetSchema(string collectionName, string[] restrictionValues)
    {
        switch (collectionName.ToUpperInvariant())
        {
            case "TABLES": return GetOleDbSchemaTable(OleDbSchemaGuid.Tables, restrictionValues);
            case "COLUMNS": return GetOleDbSchemaTable(OleDbSchemaGuid.Columns, restrictionValues);
            case "INDEXES": return GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restrictionValues);
            default: throw new NotSupportedException("The schema collection " + collectionName + " is not supported by this stand-in.");
        }
    }

    protected override void Dispose(bool disposing) { if (disposing) Close(); base.Dispose(disposing); }
}

public sealed class OleDbParameter : DbParameter
{
    public OleDbParameter() { }
    public OleDbParameter(string name, object value) { ParameterName = name; Value = value; }
    public OleDbParameter(string name, OleDbType type) { ParameterName = name; OleDbType = type; }
    public OleDbParameter(string name, OleDbType type, int size) : this(name, type) { Size = size; }

    /// <summary>
    /// OleDbType and DbType are kept apart here, where setting either one on the real
    /// OleDbParameter sets the other to match; ResetDbType likewise resets only DbType.
    /// </summary>
    public OleDbType OleDbType { get; set; } = OleDbType.VarWChar;
    public override DbType DbType { get; set; } = DbType.String;
    public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
    public override bool IsNullable { get; set; }
    public override string ParameterName { get; set; } = "";
    public override int Size { get; set; }
    public override string SourceColumn { get; set; } = "";
    public override bool SourceColumnNullMapping { get; set; }
    public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
    public override object Value { get; set; }
    public override void ResetDbType() { DbType = DbType.String; }
}

public sealed class OleDbParameterCollection : DbParameterCollection
{
    readonly List<OleDbParameter> items = new List<OleDbParameter>();

    public OleDbParameter Add(OleDbParameter p) { items.Add(p); return p; }
    public OleDbParameter Add(string name, OleDbType type) => Add(new OleDbParameter(name, type));
    public OleDbParameter Add(string name, OleDbType type, int size) => Add(new OleDbParameter(name, type, size));
    public OleDbParameter AddWithValue(string name, object value) => Add(new OleDbParameter(name, value));
    public new OleDbParameter this[int index] { get => items[index]; set => items[index] = value; }
    /// <summary>
    /// A name that is not in the list gives index -1, so List throws ArgumentOutOfRangeException,
    /// where the real collection throws IndexOutOfRangeException.
    /// </summary>
    public new OleDbParameter this[string name] { get => items[IndexOf(name)]; set => items[IndexOf(name)] = value; }
    internal IList<OleDbParameter> List => items;

    public override int Add(object value) { items.Add((OleDbParameter)value); return items.Count - 1; }
    public override void AddRange(Array values) { foreach (OleDbParameter p in values) items.Add(p); }
    public override void Clear() => items.Clear();
    public override bool Contains(object value) => items.Contains((OleDbParameter)value);
    public override bool Contains(string value) => IndexOf(value) >= 0;
    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);
    public override int Count => items.Count;
    public override IEnumerator GetEnumerator() => items.GetEnumerator();
    protected override DbParameter GetParameter(int index) => items[index];
    protected override DbParameter GetParameter(string name) => this[name];
    public override int IndexOf(object value) => items.IndexOf((OleDbParameter)value);
    public override int IndexOf(string name) => items.FindIndex(p => string.Equals(p.ParameterName, name, StringComparison.OrdinalIgnoreCase));
    public override void Insert(int index, object value) => items.Insert(index, (OleDbParameter)value);
    public override void Remove(object value) => items.Remove((OleDbParameter)value);
    public override void RemoveAt(int index) => items.RemoveAt(index);
    public override void RemoveAt(string name) => items.RemoveAt(IndexOf(name));
    protected override void SetParameter(int index, DbParameter value) => items[index] = (OleDbParameter)value;
    protected override void SetParameter(string name, DbParameter value) => items[IndexOf(name)] = (OleDbParameter)value;
    public override object SyncRoot => ((ICollection)items).SyncRoot;
}

public sealed class OleDbCommand : DbCommand
{
    readonly OleDbParameterCollection parameters = new OleDbParameterCollection();

    public OleDbCommand() { }
    public OleDbCommand(string commandText) { CommandText = commandText; }
    public OleDbCommand(string commandText, OleDbConnection connection) { CommandText = commandText; Connection = connection; }

    public override string CommandText { get; set; } = "";
    public override int CommandTimeout { get; set; } = 30;
    public override CommandType CommandType { get; set; } = CommandType.Text;
    public override bool DesignTimeVisible { get; set; }
    public override UpdateRowSource UpdatedRowSource { get; set; }
    public new OleDbConnection Connection { get; set; }
    public new OleDbParameterCollection Parameters => parameters;
    protected override DbConnection DbConnection { get => Connection; set => Connection = (OleDbConnection)value; }
    protected override DbTransaction DbTransaction { get; set; }
    protected override DbParameterCollection DbParameterCollection => parameters;

    /// <summary>
    /// Both bodies are empty: the real OleDbCommand cancels a running command and prepares the
    /// statement on the provider.
    /// </summary>
    public override void Cancel() { }
    public override void Prepare() { }
    protected override DbParameter CreateDbParameter() => new OleDbParameter();

    SqliteCommand Build(string what)
    {
        if (Connection == null) throw new InvalidOperationException(what + ": Connection property has not been initialized.");
        if (Connection.Inner == null) throw new InvalidOperationException(what + " requires an open and available Connection. The connection's current state is closed.");
        string sql = CommandType == CommandType.Text ? CommandText : "SELECT * FROM [" + CommandText + "]";
        var c = Connection.Inner.CreateCommand();
        c.CommandText = JetSql.Rewrite(sql);
        c.CommandTimeout = CommandTimeout;
        foreach (var p in parameters.List) c.Parameters.Add(new SqliteParameter { Value = JetSql.ToStored(p.Value, p.OleDbType) });
        return c;
    }

    public new OleDbDataReader ExecuteReader() => ExecuteReader(CommandBehavior.Default);
    public new OleDbDataReader ExecuteReader(CommandBehavior behavior)
    {
        var c = Build("ExecuteReader");
        try { return new OleDbDataReader(c.ExecuteReader(), c, (behavior & CommandBehavior.CloseConnection) != 0 ? Connection : null); }
        catch (SqliteException e) { c.Dispose(); throw new OleDbException(e.Message, e); }
    }
    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => ExecuteReader(behavior);

    public override int ExecuteNonQuery()
    {
        using (var c = Build("ExecuteNonQuery"))
        {
            try { return c.ExecuteNonQuery(); }
            catch (SqliteException e) { throw new OleDbException(e.Message, e); }
        }
    }

    public override object ExecuteScalar()
    {
        using (var r = ExecuteReader())
            return r.Read() ? r.GetValue(0) : null;
    }
}

public sealed class OleDbDataReader : DbDataReader
{
    readonly SqliteDataReader inner;
    readonly SqliteCommand command;
    readonly OleDbConnection closeWith;
    Type[] types;

    internal OleDbDataReader(SqliteDataReader r, SqliteCommand c, OleDbConnection closeConnection) { inner = r; command = c; closeWith = closeConnection; }

    Type[] Types
    {
        get
        {
            if (types != null) return types;
            var t = new Type[inner.FieldCount];
            var whole = new List<int>(); // columns without declared type (SUM, expression) whose first row holds a whole number
            for (int i = 0; i < t.Length; i++)
            {
                t[i] = JetSql.TypeOfDeclared(inner.GetDataTypeName(i));
                if (t[i] == null) { t[i] = inner.GetFieldType(i); if (t[i] == typeof(long)) { t[i] = typeof(int); whole.Add(i); } }
            }
            // Jet types such a column for all its rows: where a later row holds a fraction it is Double (the rows are read once more to see)
            if (whole.Count > 0)
                using (var c = (SqliteCommand)command.Clone())
                using (var r = c.ExecuteReader())
                    while (r.Read()) foreach (int i in whole) if (r.GetValue(i) is double) t[i] = typeof(double);
            return types = t;
        }
    }

    public override object GetValue(int i)
    {
        object v;
        try { v = inner.GetValue(i); }
        catch (FormatException) { v = DBNull.Value; }
        return JetSql.ToJet(v, Types[i]);
    }

    public override bool Read() => inner.Read();
    public override bool NextResult() => inner.NextResult();
    public override bool HasRows => inner.HasRows;
    public override int FieldCount => inner.FieldCount;
    public override int RecordsAffected => inner.RecordsAffected;
    public override int Depth => 0;
    public override bool IsClosed => inner.IsClosed;
    public override object this[int i] => GetValue(i);
    public override object this[string name] => GetValue(GetOrdinal(name));
    // SQLite may name a column "NAME:1" (a join's duplicate); Jet names it NAME
    public override string GetName(int i) { string n = inner.GetName(i); int c = n.LastIndexOf(':'); return c > 0 && n.Substring(c + 1).All(char.IsDigit) ? n.Substring(0, c) : n; }
    public override int GetOrdinal(string name) { for (int i = 0; i < FieldCount; i++) if (string.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase)) return i; return inner.GetOrdinal(name); }
    public override Type GetFieldType(int i) => Types[i];
    public override string GetDataTypeName(int i) => Types[i].Name;
    public override bool IsDBNull(int i) => inner.IsDBNull(i);
    public override int GetValues(object[] values)
    {
        int n = Math.Min(values.Length, FieldCount);
        for (int i = 0; i < n; i++) values[i] = GetValue(i);
        return n;
    }
    public override bool GetBoolean(int i) => (bool)GetValue(i);
    public override byte GetByte(int i) => (byte)GetValue(i);
    public override char GetChar(int i) => ((string)GetValue(i))[0];
    public override DateTime GetDateTime(int i) => (DateTime)GetValue(i);
    public override decimal GetDecimal(int i) => (decimal)GetValue(i);
    public override double GetDouble(int i) => (double)GetValue(i);
    public override float GetFloat(int i) => (float)GetValue(i);
    public override Guid GetGuid(int i) => (Guid)GetValue(i);
    public override short GetInt16(int i) => (short)GetValue(i);
    public override int GetInt32(int i) => (int)GetValue(i);
    public override long GetInt64(int i) => (long)GetValue(i);
    public override string GetString(int i) => (string)GetValue(i);
    public override long GetBytes(int i, long offset, byte[] buffer, int bufferOffset, int length) => inner.GetBytes(i, offset, buffer, bufferOffset, length);
    public override long GetChars(int i, long offset, char[] buffer, int bufferOffset, int length) => inner.GetChars(i, offset, buffer, bufferOffset, length);
    public override IEnumerator GetEnumerator() => new DbEnumerator(this);

    // Column name, ordinal and .NET type of each column; no key columns, so DataTable.Load adds no constraints.
    public override DataTable GetSchemaTable()
    {
        var t = new DataTable("SchemaTable");
        t.Columns.Add("ColumnName", typeof(string));
        t.Columns.Add("ColumnOrdinal", typeof(int));
        t.Columns.Add("ColumnSize", typeof(int));
        t.Columns.Add("NumericPrecision", typeof(short));
        t.Columns.Add("NumericScale", typeof(short));
        t.Columns.Add("DataType", typeof(Type));
        t.Columns.Add("ProviderType", typeof(int));
        t.Columns.Add("IsLong", typeof(bool));
        t.Columns.Add("AllowDBNull", typeof(bool));
        t.Columns.Add("IsReadOnly", typeof(bool));
        t.Columns.Add("IsUnique", typeof(bool));
        t.Columns.Add("IsKey", typeof(bool));
        t.Columns.Add("IsAutoIncrement", typeof(bool));
        t.Columns.Add("BaseTableName", typeof(string));
        t.Columns.Add("BaseColumnName", typeof(string));
        for (int i = 0; i < FieldCount; i++)
            t.Rows.Add(GetName(i), i, -1, DBNull.Value, DBNull.Value, Types[i], 0, false, true, false, false, false, false, DBNull.Value, GetName(i));
        return t;
    }

    public override void Close()
    {
        if (inner.IsClosed) return;
        inner.Close();
        command.Dispose();
        closeWith?.Close();
    }
}

public sealed class OleDbDataAdapter : DbDataAdapter
{
    public OleDbDataAdapter() { }
    public OleDbDataAdapter(OleDbCommand selectCommand) { SelectCommand = selectCommand; }
    public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection) { SelectCommand = new OleDbCommand(selectCommandText, selectConnection); }

    /// <summary>
    /// Only SelectCommand is retyped; InsertCommand, UpdateCommand and DeleteCommand stay the base
    /// DbCommand properties, where the real adapter exposes them as OleDbCommand.
    /// </summary>
    public new OleDbCommand SelectCommand { get => (OleDbCommand)base.SelectCommand; set => base.SelectCommand = value; }
}
