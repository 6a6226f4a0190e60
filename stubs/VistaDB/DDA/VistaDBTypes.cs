// Stand-in for the embedded database engine's public enums (namespace VistaDB): the column data
// types and the modes a database is opened in.
namespace VistaDB
{
    // Numbered as DBStructure prints them through Enum.GetName.
    public enum VistaDBType
    {
        Char = 1, NChar = 2, VarChar = 3, NVarChar = 4, Text = 5, NText = 6,
        TinyInt = 8, SmallInt = 9, Int = 10, BigInt = 11, Real = 12, Float = 13, Decimal = 14,
        Money = 15, SmallMoney = 16, Bit = 17, DateTime = 19, Image = 20, VarBinary = 21,
        UniqueIdentifier = 22, SmallDateTime = 23, Timestamp = 24, Unknown = 31
    }

    // 0..n-1: the editor's access-mode captions and icons follow this order.
    public enum VistaDBDatabaseOpenMode
    {
        ExclusiveReadWrite,
        ExclusiveReadOnly,
        NonexclusiveReadWrite,
        NonexclusiveReadOnly
    }
}
