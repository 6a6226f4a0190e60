/*
 * Declares contracts for reading a source database during migration: the database reader supplies
 * the database structure, per-table row counts and table readers, and each table reader returns
 * records as object arrays.
 */
using VistaDB;
using VistaDB.Provider;
using VistaDB.DDA;

namespace DBStructure
{
    public interface IMigrationDatabaseReader
    {
        void OpenDatabase();
        void CloseDatabase();

        IMigrationTableReader OpenTable(string tableName);
        DatabaseStructure GetDatabaseStructure();

        long GetTableRowCount(string tableName);
    }

    public interface IMigrationTableReader
    {
        object[] GetRecord(TableStructure str);
        void Close();
    }
}
