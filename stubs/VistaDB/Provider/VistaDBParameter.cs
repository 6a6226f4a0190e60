// Stand-in for the embedded database engine's command parameter (VistaDB.Provider.VistaDBParameter).
using System.Data;
using System.Data.Common;

namespace VistaDB.Provider
{
    public partial class VistaDBParameter : DbParameter
    {
        DbType dbType = DbType.Object;
        object value;

        public VistaDBParameter() { }

        public VistaDBParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
        }

        // Object (the default) lets SQLite take the type from the value.
        public override DbType DbType
        {
            get { return dbType; }
            set { dbType = value; }
        }

        /// <summary>
        /// In this stub Direction is kept but ignored: Output parameters get no value back, unlike
        /// the engine's OUT parameters.
        /// </summary>
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;

        public override object Value
        {
            get { return value; }
            set { this.value = value; }
        }

        public override void ResetDbType() { dbType = DbType.Object; }
    }
}
