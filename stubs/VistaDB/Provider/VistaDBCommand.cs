// Stand-in for the embedded database engine's command (VistaDB.Provider.VistaDBCommand): its SQL
// and @name parameters are run by SQLite on the connection's file.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;
using VistaDB.Diagnostic;

namespace VistaDB.Provider
{
    public partial class VistaDBCommand : DbCommand
    {
        VistaDBConnection connection;
        VistaDBTransaction transaction;
        readonly VistaDBParameterCollection parameters = new VistaDBParameterCollection();

        public VistaDBCommand() { }

        public VistaDBCommand(string commandText)
        {
            CommandText = commandText;
        }

        public VistaDBCommand(string commandText, VistaDBConnection connection)
        {
            CommandText = commandText;
            this.connection = connection;
        }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; } = UpdateRowSource.None;

        public new VistaDBConnection Connection
        {
            get { return connection; }
            set { connection = value; }
        }

        protected override DbConnection DbConnection
        {
            get { return connection; }
            set { connection = (VistaDBConnection)value; }
        }

        public new VistaDBTransaction Transaction
        {
            get { return transaction; }
            set { transaction = value; }
        }

        protected override DbTransaction DbTransaction
        {
            get { return transaction; }
            set { transaction = (VistaDBTransaction)value; }
        }

        public new VistaDBParameterCollection Parameters { get { return parameters; } }

        protected override DbParameterCollection DbParameterCollection { get { return parameters; } }

        protected override DbParameter CreateDbParameter() { return new VistaDBParameter(); }

        public override void Cancel() { }

        public override void Prepare() { }

        // The SQLite command for this text, connection, transaction and parameters.
        SqliteCommand Build()
        {
            if (connection == null || connection.State != ConnectionState.Open)
                throw new InvalidOperationException("The command's connection is not open.");
            var cmd = new SqliteCommand(CommandText, connection.sqlite);
            if (transaction != null)
                cmd.Transaction = transaction.sqlite;
            foreach (VistaDBParameter p in parameters)
            {
                var sp = new SqliteParameter(p.ParameterName, p.DbType);
                sp.Value = p.Value ?? DBNull.Value;
                cmd.Parameters.Add(sp);
            }
            return cmd;
        }

        public override int ExecuteNonQuery()
        {
            try
            {
                using (var cmd = Build())
                    return cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, CommandText);
            }
        }

        public override object ExecuteScalar()
        {
            try
            {
                using (var cmd = Build())
                    return cmd.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, CommandText);
            }
        }

        public new VistaDBDataReader ExecuteReader()
        {
            return (VistaDBDataReader)ExecuteDbDataReader(CommandBehavior.Default);
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            try
            {
                var cmd = Build();
                return new VistaDBDataReader(cmd, cmd.ExecuteReader(behavior));
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, CommandText);
            }
        }
    }
}
