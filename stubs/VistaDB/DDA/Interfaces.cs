// Stand-in for the embedded database engine's direct data access (DDA) interfaces (namespace
// VistaDB.DDA): the engine, databases, tables and their schema objects as the table editor uses them.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace VistaDB.DDA
{
    // Progress of a long operation (pack, repair): the operation's name and its percentage.
    public delegate void OperationCallbackDelegate(string operation, int progress);

    public delegate Exception VistaDBDDAEventDelegate(IVistaDBDDAEventDelegate handler, IVistaDBRow row);

    public enum VistaDBReferentialIntegrity { None, Cascade, SetNull, SetDefault }

    [Flags]
    public enum TriggerAction { AfterInsert = 1, AfterUpdate = 2, AfterDelete = 4 }

    public interface IVistaDBDDAEventDelegate { }

    public interface IVistaDBRow { }

    public interface IVistaDBDDA : IDisposable
    {
        IVistaDBDatabase CreateDatabase(string fileName, bool exclusive, string password, int pageSize, int lcid, bool caseSensitive);
        IVistaDBDatabase OpenDatabase(string fileName, VistaDBDatabaseOpenMode mode, string password);
        IVistaDBDatabase OpenIsolatedDatabase(string fileName, VistaDBDatabaseOpenMode mode, string password);
        void PackDatabase(string fileName, string oldPassword, string newPassword, int pageSize, int lcid, bool caseSensitive, bool backup, OperationCallbackDelegate callback);
        void PackDatabase(string fileName, string password, bool backup, OperationCallbackDelegate callback);
        void RepairDatabase(string fileName, string password, OperationCallbackDelegate callback);
    }

    public interface IVistaDBTable : IDisposable
    {
        bool IsClosed { get; }
        bool EndOfTable { get; }
        long RowCount { get; }
        void Close();
        void First();
        void Next();
        void Delete();
        long RowId { get; }
        object Get(string columnName);
        bool Seek(long rowId);
        long Insert(IDictionary<string, object> values);
        void Put(IDictionary<string, object> values);
        object Evaluate(string expression);
        void SetDDAEventDelegate(VistaDBDDAEventDelegate eventDelegate);
        void CreateIndex(string name, string keyExpression, bool primary, bool unique);
        void CreateFTSIndex(string name, string keyExpression);
        void DropIndex(string name);
        void CreateConstraint(string name, string expression, string description, bool onInsert, bool onUpdate, bool onDelete);
        void DropConstraint(string name);
        void CreateForeignKey(string name, string foreignKey, string primaryTable, VistaDBReferentialIntegrity onUpdate, VistaDBReferentialIntegrity onDelete, string description);
        void DropForeignKey(string name);
        void CreateIdentity(string column, string seed, string step);
        void DropIdentity(string column);
        void CreateDefaultValue(string column, string expression, bool useInUpdate, string description);
        void DropDefaultValue(string column);
    }

    public interface IVistaDBDatabase : IVistaDBTable
    {
        string Name { get; }
        string Description { get; set; }
        int PageSize { get; }
        CultureInfo Culture { get; }
        bool CaseSensitive { get; }
        VistaDBDatabaseOpenMode Mode { get; }
        int NestedTransactionLevel { get; }
        List<string> GetTableNames();
        IVistaDBTableSchema TableSchema(string tableName);
        IVistaDBTableSchema NewTable(string tableName);
        IVistaDBTable OpenTable(string tableName, bool exclusive, bool readOnly);
        IVistaDBTable CreateTable(IVistaDBTableSchema schema, bool exclusive, bool readOnly);
        void AlterTable(string oldName, IVistaDBTableSchema schema);
        void DropTable(string tableName);
        IVistaDBRelationshipCollection Relationships { get; }
        void BeginTransaction();
        void CommitTransaction();
        void RollbackTransaction();
        IVistaDBAssemblyCollection GetAssemblies();
        void AddAssembly(string name, string fileName, string description);
        void DropAssembly(string name, bool force);
        IVistaDBClrProcedureCollection GetClrProcedures();
        void RegisterClrProcedure(string procedureName, string clrMethod, string assemblyName, string description);
        void UnregisterClrProcedure(string procedureName);
        IVistaDBClrTriggerCollection GetClrTriggers();
        IVistaDBClrTriggerCollection GetClrTriggers(string tableName);
    }

    public interface IVistaDBColumnAttributes
    {
        string Name { get; }
        VistaDBType Type { get; }
        Type SystemType { get; }
        int MaxLength { get; }
        int CodePage { get; }
        bool AllowNull { get; }
        bool ReadOnly { get; }
        bool Encrypted { get; }
        bool Packed { get; }
        bool ExtendedType { get; }
        string Caption { get; }
        string Description { get; }
        int RowIndex { get; }
    }

    public interface IVistaDBKeyColumn
    {
        int RowIndex { get; }
    }

    public interface IVistaDBIndexInformation
    {
        string Name { get; }
        string KeyExpression { get; }
        IVistaDBKeyColumn[] KeyStructure { get; }
        bool Primary { get; }
        bool Unique { get; }
        bool FKConstraint { get; }
        bool FullTextSearch { get; }
    }

    public interface IVistaDBConstraintInformation
    {
        string Name { get; }
        string Expression { get; }
        string Description { get; }
        bool AffectsInsertion { get; }
        bool AffectsUpdate { get; }
        bool AffectsDelete { get; }
    }

    public interface IVistaDBIdentityInformation
    {
        string SeedValue { get; }
        string StepExpression { get; }
    }

    public interface IVistaDBDefaultValueInformation
    {
        string Expression { get; }
        bool UseInUpdate { get; }
    }

    public interface IVistaDBRelationshipInformation
    {
        string Name { get; }
        string ForeignTable { get; }
        string ForeignKey { get; }
        string PrimaryTable { get; }
        string Description { get; }
        VistaDBReferentialIntegrity UpdateIntegrity { get; }
        VistaDBReferentialIntegrity DeleteIntegrity { get; }
    }

    public interface IVistaDBRelationshipCollection
    {
        ICollection<IVistaDBRelationshipInformation> Values { get; }
        IVistaDBRelationshipInformation this[string name] { get; }
    }

    public interface IVistaDBTableSchema : IEnumerable<IVistaDBColumnAttributes>
    {
        string Name { get; set; }
        IVistaDBColumnAttributes this[string columnName] { get; }
        VistaDBSchemaCollection<IVistaDBIndexInformation> Indexes { get; }
        VistaDBSchemaCollection<IVistaDBConstraintInformation> Constraints { get; }
        VistaDBSchemaCollection<IVistaDBRelationshipInformation> ForeignKeys { get; }
        VistaDBSchemaCollection<IVistaDBIdentityInformation> Identities { get; }
        VistaDBSchemaCollection<IVistaDBDefaultValueInformation> DefaultValues { get; }
        void DropColumn(string columnName);
        IVistaDBColumnAttributes AddColumn(string columnName, VistaDBType type, int maxLength);
        void AlterColumnName(string oldName, string newName);
        void AlterColumnType(string columnName, VistaDBType type, int maxLength);
        void DefineColumnAttributes(string columnName, bool allowNull, string caption, string description);
    }

    public interface IVistaDBAssemblyInformation
    {
        string Name { get; }
        string FullName { get; }
        string ImageRuntimeVersion { get; }
        string Description { get; }
        IVistaDBClrProcedureCollection Procedures { get; }
    }

    public interface IVistaDBAssemblyCollection : IEnumerable<IVistaDBAssemblyInformation>
    {
        IVistaDBAssemblyInformation this[string name] { get; }
    }

    public interface IVistaDBClrProcedureInformation
    {
        string Name { get; }
        string AssemblyName { get; }
        string FullHostedName { get; }
        string Signature { get; }
        string Description { get; }
    }

    public interface IVistaDBClrProcedureCollection : IEnumerable<IVistaDBClrProcedureInformation>
    {
        IVistaDBClrProcedureInformation this[string name] { get; }
    }

    public interface IVistaDBClrTriggerInformation
    {
        string Name { get; }
        string TableName { get; }
        string AssemblyName { get; }
        string FullHostedName { get; }
        string Signature { get; }
        string Description { get; }
        TriggerAction TriggerAction { get; }
    }

    public interface IVistaDBClrTriggerCollection : IEnumerable<IVistaDBClrTriggerInformation>
    {
        int Count { get; }
        IVistaDBClrTriggerInformation this[string name] { get; }
    }

    // A schema's named objects; looking up a missing name gives null.
    public class VistaDBSchemaCollection<T> : Dictionary<string, T> where T : class
    {
        public VistaDBSchemaCollection() : base(StringComparer.OrdinalIgnoreCase) { }

        public new T this[string name]
        {
            get { T value; return name != null && TryGetValue(name, out value) ? value : null; }
            set { base[name] = value; }
        }
    }
}
