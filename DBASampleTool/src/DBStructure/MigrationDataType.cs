namespace DBStructure
{
	/// <summary>
	/// Data types a migrated value is written as, and the source engines a migration reads from.
	/// A data type's value is the VistaDB type code of ColumnStructure's type map, so a column's
	/// Type can be compared with it directly (TableStructure's INSERT generation does).
	/// </summary>
	public enum MigrationDataType
	{
		sqlChar = 1,
		sqlNChar = 2,
		sqlVarChar = 3,
		sqlNVarChar = 4,
		sqlText = 5,
		sqlNText = 6,
		sqlShortInt = 9,
		sqlInt = 10,
		sqlDouble = 13,
		sqlDecimal = 14,
		sqlNumeric = 15,
		sqlBoolean = 17,
		sqlDateTime = 19,
		sqlImage = 20,
		sqlBinary = 21,
		sqlGuid = 22,
		sqlDBTimeStamp = 23,

		// Source engines, apart from the type codes (ViewStructure.Convert).
		sqlServer = 100
	}

	/// <summary>
	/// What a foreign key does to the referencing rows when the referenced row is updated or
	/// deleted. ForeignKeyStructure keeps these as ints.
	/// </summary>
	public enum RuleActions
	{
		NoAction = 0,
		Cascade = 1,
		SetNull = 2,
		SetDefault = 3
	}
}
