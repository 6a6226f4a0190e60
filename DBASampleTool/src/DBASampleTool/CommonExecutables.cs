using System;
using System.Windows.Forms;

using VistaDB.DDA;
using VistaDB;


namespace DBASampleTool
{
    /// <summary>
    /// Kind of information a tree node shows
    /// </summary>
    public enum TypeOfInfo
    {
        /// <summary>
        /// No selected information
        /// </summary>
        None,
        /// <summary>
        /// Database information type
        /// </summary>
        Database,
        /// <summary>
        /// SQL information type
        /// </summary>
        SQL,
        /// <summary>
        /// Data information type
        /// </summary>
        Data,
        /// <summary>
        /// Tables information type
        /// </summary>
        Tables,
        /// <summary>
        /// Table information type
        /// </summary>
        Table,
        /// <summary>
        /// Columns information type
        /// </summary>
        Columns,
        /// <summary>
        /// Column information type
        /// </summary>
        Column,
        /// <summary>
        /// Indexes information type
        /// </summary>
        Indexes,
        /// <summary>
        /// Index information type
        /// </summary>
        Index,
        /// <summary>
        /// Triggers information type
        /// </summary>
        Triggers,
        /// <summary>
        /// Trigger information type
        /// </summary>
        Trigger,
        /// <summary>
        /// Constraints information type
        /// </summary>
        Constraints,
        /// <summary>
        /// Constraint information type
        /// </summary>
        Constraint,
        /// <summary>
        /// Foreign keys information type
        /// </summary>
        ForeignKeys,
        /// <summary>
        /// Views information type
        /// </summary>
        Views,
        /// <summary>
        /// View information type
        /// </summary>
        View,
        /// <summary>
        /// ViewData information type
        /// </summary>
        ViewData,
        /// <summary>
        /// ViewColumns information type
        /// </summary>
        ViewColumns,
        /// <summary>
        /// ViewColumn information type
        /// </summary>
        ViewColumn,
        /// <summary>
        /// Relationships information type
        /// </summary>
        Relationships,
        /// <summary>
        /// Relationship information type
        /// </summary>
        Relationship,
        /// <summary>
        /// Assemblies information type
        /// </summary>
        Assemblies,
        /// <summary>
        /// Assembly information type
        /// </summary>
        Assembly,
        /// <summary>
        /// CLR procedure information type
        /// </summary>
        ClrProc,
        /// <summary>
        /// CLR procedures information type
        /// </summary>
        ClrProcs,
        /// <summary>
        /// Stored procedures information type
        /// </summary>
        StoredProcs,
        /// <summary>
        /// Stored procedure information type
        /// </summary>
        StoredProc,
        /// <summary>
        /// Stored procedure parameters information type
        /// </summary>
        StoredProcParams,
        /// <summary>
        /// Stored procedure parameter information type
        /// </summary>
        StoredProcParam,
        /// <summary>
        /// Programmability information type
        /// </summary>
        Programmability,
        /// <summary>
        /// UDF functions information type
        /// </summary>
        Udfs,
        /// <summary>
        /// UDF function information type
        /// </summary>
        Udf
    }

    /// <summary>
    /// Alter table delegate
    /// </summary>
    /// <param name="schema">Table schema</param>
    /// <param name="newName">New table name</param>
    /// <returns>True if table altered</returns>
    public delegate bool AlterTableDelegate(IVistaDBTableSchema schema, string newName);
    /// <summary>
    /// Create table delegate
    /// </summary>
    /// <param name="schema">Table schema</param>
    /// <param name="newName">Table name</param>
    /// <returns>True if table created</returns>
    public delegate bool CreateTableDelegate(IVistaDBTableSchema schema, string newName);
    /// <summary>
    /// Create view delegate
    /// </summary>
    public delegate bool CreateViewDelegate(string viewName, string aliases, string description, string sqlExpression);
    /// <summary>
    /// Alter view delegate
    /// </summary>
    public delegate bool AlterViewDelegate(string viewName, string aliases, string description, string sqlExpression);
    /// <summary>
    /// Stored procedure API delegate
    /// </summary>
    /// <param name="query">SQL query</param>
    /// <returns>True on success</returns>
    public delegate bool StoredProcApiDelegate(string query);
    /// <summary>
    /// Close child form delegate
    /// </summary>
    /// <param name="form">Child form to close</param>
    public delegate void CloseChildFormDelegate(Form form);
    /// <summary>
    /// Test view syntax delegate
    /// </summary>
    public delegate bool TestViewSyntaxDelegate();
    /// <summary>
    /// Execute SQL expression delegate
    /// </summary>
    /// <param name="expression">SQL expression</param>
    /// <returns>True on success</returns>
    public delegate bool TestSQLExpressionDelegate(string expression);
    /// <summary>
    /// Test view delegate
    /// </summary>
    /// <param name="queryText">Query text</param>
    /// <returns>Record count</returns>
    public delegate int TestViewDelegate(string queryText);

    /// <summary>
    /// Type of index
    /// </summary>
    public enum IndexType
    {
        /// <summary>
        /// SQL index
        /// </summary>
        Sql,
        /// <summary>
        /// Full text search index
        /// </summary>
        FullTextSearch
    }

    /// <summary>
    /// Table configuration information
    /// </summary>
    public struct TableConfigInfo
    {
        /// <summary>
        /// True if filter is used
        /// </summary>
        public bool IsFilter;
        /// <summary>
        /// Table filter
        /// </summary>
        public string Filter;
        /// <summary>
        /// True if scope is used
        /// </summary>
        public bool IsScope;
        /// <summary>
        /// Scope low value
        /// </summary>
        public string ScopeLow;
        /// <summary>
        /// Scope high value
        /// </summary>
        public string ScopeHigh;
        /// <summary>
        /// Active index name
        /// </summary>
        public string IndexName;
        /// <summary>
        /// Num of fields for order
        /// </summary>
        public int FieldsOrder;
        /// <summary>
        /// True if full text search index is active
        /// </summary>
        public bool IsFts;
        /// <summary>
        /// FTS field name
        /// </summary>
        public string FtsField;
        /// <summary>
        /// FTS pattern
        /// </summary>
        public string FtsPattern;
        /// <summary>
        /// Current record number
        /// </summary>
        public int RecNo;
        /// <summary>
        /// Find expression
        /// </summary>
        public string FindExpression;
        /// <summary>
        /// Eval test expression
        /// </summary>
        public string EvalTest;
        /// <summary>
        /// Default    settings
        /// </summary>
        public int DefaultSettings;
        /// <summary>
        /// Selected    tab
        /// </summary>
        public int SelectedTab;
    };

    /// <summary>
    /// Store VistaDB parameter information
    /// </summary>
    internal struct VistaDBParameterInformation
    {
        /// <summary>
        /// Name of parameter
        /// </summary>
        public string Name;
        /// <summary>
        /// parameter type
        /// </summary>
        public VistaDBType Type;
        /// <summary>
        /// Ordinal parameter value
        /// </summary>
        public int Ordinal;
        /// <summary>
        /// True if parameter is out parameter
        /// </summary>
        public bool OutParameter;
        /// <summary>
        /// Parameter default value
        /// </summary>
        public string DefaultValue;
    }
}
