/*
 * Unit tests of the scripts that the structure classes generate. RowsReader plays a source
 * database that serves queued rows to INSERT generation and records whether it is open. Sql and
 * Index build SQL Server style columns and single-column indexes. The tests cover index, foreign
 * key and check scripts, INSERTs of culture-parsed values under IDENTITY_INSERT, the identity
 * seed, the refusal of values that do not fit, the XML round trip of the user's selection, and
 * view conversion.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using DBStructure.Exceptions;
using Xunit;

namespace DBStructure.Tests
{
	// Plays a source database reader: the rows of one table
	class RowsReader : IMigrationDatabaseReader, IMigrationTableReader
	{
		/// <summary>
		/// Rows are dequeued, so each instance serves its rows once; GetRecord returns null when
		/// the queue is empty, and GetTableRowCount reports the rows still left.
		/// </summary>
		readonly Queue<object[]> rows;
		/// <summary>
		/// The tests assert that this is false after a script is generated, including one that
		/// threw, to show the database was closed again.
		/// </summary>
		public bool Open;
		public RowsReader(params object[][] rows) { this.rows = new Queue<object[]>(rows); }
		public void OpenDatabase() { Open = true; }
		public void CloseDatabase() { Open = false; }
		/// <summary>
		/// Returns itself, so the table reader and the database reader share one queue; the table
		/// name is ignored.
		/// </summary>
		public IMigrationTableReader OpenTable(string tableName) { return this; }
		public DatabaseStructure GetDatabaseStructure() { return null; }
		public long GetTableRowCount(string tableName) { return rows.Count; }
		public object[] GetRecord(TableStructure str) { return rows.Count == 0 ? null : rows.Dequeue(); }
		public void Close() { }
	}

	public class ScriptTests
	{
		/// <summary>
		/// Expected scripts join lines with Environment.NewLine.
		/// </summary>
		static readonly string NL = Environment.NewLine;

		// a column as a SQL Server source describes it
		internal static ColumnStructure Sql(string name, string type, int width, bool allowNull = true, string def = null, bool identity = false)
		{
			// With identity set, "1" is passed for each of the two values after it, otherwise
			// null; def follows them.
			return new ColumnStructure(name, null, type, width, 0, identity, identity ? "1" : null, identity ? "1" : null,
				def, false, allowNull, null, false, false, false, false);
		}

		internal static IndexStructure Index(string name, string key, bool unique, bool pk)
		{
			// The key is passed both bare and in brackets.
			return new IndexStructure(name, key, "[" + key + "]", unique, pk, false, false, false);
		}

		[Fact]
		public void IndexesForeignKeysAndConstraintsGenerateTheirScripts()
		{
			// Cascade/SetNull on FK-Order gives both ON clauses, while FK-Product's NoAction on
			// delete adds no ON DELETE clause, as the assert below shows.
			var lines = new TableStructure(
				new[] { Sql("OrderId", "int", 4), Sql("Product", "nvarchar", 40), Sql("Qty", "int", 4) },
				new[] { Index("IX-Product", "Product", false, false) },
				new[] {
					new ForeignKeyStructure("FK-Order", "dbo.Orders", "dbo.OrderLines", "[Id]", "[OrderId]", null, (int)RuleActions.Cascade, (int)RuleActions.SetNull),
					new ForeignKeyStructure("FK-Product", "dbo.Products", "dbo.OrderLines", "[Name]", "[Product]", null, (int)RuleActions.SetDefault, (int)RuleActions.NoAction) },
				new[] { new ConstraintStructure("CK-Qty", "Qty > 0", null, true, true, false) },
				"dbo.OrderLines", null).Convert();

			string script = new DatabaseStructure(new[] { lines }, null).GenerateSqlScript(false, null, CultureInfo.InvariantCulture);

			// The check constraint's flags (true, true, false) appear as CHECK ON UPDATE ON
			// DELETE, and the constraint closes the CREATE TABLE.
			Assert.Contains("[Qty] INT," + NL + "CONSTRAINT [CK_Qty] CHECK ON UPDATE ON DELETE (Qty > 0));", script);
			Assert.Contains("CREATE INDEX [IX_Product] ON [OrderLines] ([Product]);", script);
			// Both foreign keys go into one ALTER TABLE, separated by a comma, and the statement
			// ends with a newline and a semicolon.
			Assert.Contains("ALTER TABLE [OrderLines]" + NL + "ADD" + NL
				+ "CONSTRAINT [FK_Order] FOREIGN KEY ([OrderId]) REFERENCES [Orders] ([Id]) ON UPDATE CASCADE ON DELETE SET NULL," + NL
				+ "CONSTRAINT [FK_Product] FOREIGN KEY ([Product]) REFERENCES [Products] ([Name]) ON UPDATE SET DEFAULT" + NL + ";", script);
		}

		/// <summary>
		/// The Id column is an identity, and MigrateData is set so that rows are scripted.
		/// </summary>
		static TableStructure Payments()
		{
			var table = new TableStructure(
				new[] { Sql("Id", "int", 4, false, null, true), Sql("Name", "nvarchar", 40), Sql("Amount", "decimal", 9),
					Sql("Paid", "bit", 1), Sql("Created", "datetime", 8), Sql("Scan", "image", 0) },
				new[] { Index("PK", "Id", true, true) }, new ForeignKeyStructure[0],
				new[] { new ConstraintStructure("CK", "Amount >= 0", null) }, "Payments", null);
			table.MigrateData = true;
			return table;
		}

		[Fact]
		public void RowsBecomeInsertsWithValidatedValuesBeforeKeysAndIdentity()
		{
			// Under de-DE, "1.234,5" reads as 1234.5 and "01.05.2024 13:45" as 1 May 2024. In the
			// second row, null gives NULL, 2m gives 2 and the empty array gives X''.
			var reader = new RowsReader(new object[] { 7, "it's", "1.234,5", true, "01.05.2024 13:45", new byte[] { 0x0A, 0xFF } },
				new object[] { 8, null, 2m, false, new DateTime(2024, 5, 2), new byte[0] });

			TableStructure payments = Payments();
			// With insertDataBeforeTableObjects true, the INSERTs come before the key and check,
			// and the identity is added last, which lets the explicit ids 7 and 8 go in.
			string script = payments.GenerateSqlScript(true, reader, new CultureInfo("de-DE"));

			// Booleans are written as 1 and 0.
			Assert.Contains("SET IDENTITY_INSERT [Payments] ON;" + NL
				+ "INSERT [Payments] ([Id],[Name],[Amount],[Paid],[Created],[Scan]) VALUES (7,'it''s',1234.5,1,'2024-05-01 13:45:00.000',X'0AFF');" + NL
				+ "INSERT [Payments] ([Id],[Name],[Amount],[Paid],[Created],[Scan]) VALUES (8,NULL,2,0,'2024-05-02 00:00:00.000',X'');" + NL
				+ "SET IDENTITY_INSERT [Payments] OFF;", script);
			Assert.Contains("ALTER TABLE [Payments]" + NL + "ADD" + NL + "CONSTRAINT [PK] PRIMARY KEY ([Id])," + NL + "CONSTRAINT [CK] CHECK (Amount >= 0);", script);
			Assert.EndsWith("ALTER TABLE [Payments]" + NL + "ALTER COLUMN [Id] INT NOT NULL IDENTITY (1, 1);", script);
			Assert.False(reader.Open);

			// the key unchecked afterwards: the next script adds the check alone
			payments.Indexes[0].Checked = false;
			// The second run gets an empty reader, so it has no rows; the unchecked primary key
			// drops out of the ALTER TABLE.
			Assert.Contains("ALTER TABLE [Payments]" + NL + "ADD" + NL + "CONSTRAINT [CK] CHECK (Amount >= 0);",
				payments.GenerateSqlScript(true, new RowsReader(), CultureInfo.InvariantCulture));
		}

		[Fact]
		public void IdentityOfAnOlderEngineColumnWithADefaultStartsAtOne()
		{
			// the older engine's types are numbered 0..12 (8: its Int32); its columns give a step but no seed
			var counter = new ColumnStructure("Id", null, (VistaDB.VistaDBType)8, 4, 0, true, "1", "0", false, false, null, false, false, false, false);
			string script = new TableStructure(new[] { counter }, new IndexStructure[0], new ForeignKeyStructure[0], new ConstraintStructure[0], "Counters", null)
				.Convert().GenerateSqlScript(false, null, CultureInfo.InvariantCulture);

			Assert.Contains("[Id] INT NOT NULL DEFAULT '0' IDENTITY (1, 1)", script);
		}

		[Theory]
		[InlineData(2, "12 apples")]
		[InlineData(4, "next Monday")]
		[InlineData(5, "not bytes")]
		public void ValueThatDoesNotFitItsColumnIsRefused(int column, object value)
		{
			// Columns 2, 4 and 5 are Amount, Created and Scan; each case replaces one of them with
			// a value that does not fit.
			var row = new object[] { 1, "a", 1m, true, DateTime.Today, new byte[0] };
			row[column] = value;
			var reader = new RowsReader(row);

			// The InvalidValueException from SqlExpressions propagates out of the script
			// generation, and the next line shows the reader was still closed.
			Assert.Throws<InvalidValueException>(() => Payments().GenerateSqlScript(true, reader, CultureInfo.InvariantCulture));
			Assert.False(reader.Open);
		}

		[Fact]
		public void SelectionSavesToXmlAndLoadsBack()
		{
			// A factory, so that Load is tried on a freshly built structure with the same shape.
			Func<DatabaseStructure> source = () => new DatabaseStructure(
				new[] { new TableStructure(new[] { Sql("Id", "int", 4), Sql("Name", "varchar", 20), Sql("Shape", "geometry", 0) },
					new[] { Index("PK", "Id", true, true) },
					new[] { new ForeignKeyStructure("FK", "Owners", "[Id]", null, 0, 0) },
					new[] { new ConstraintStructure("CK", "Id > 0", null) }, "Things", null) },
				new[] { new ViewStructure("V", "SELECT Id FROM Things", null) });
			var db = source();
			TableStructure t = db.Tables[0];
			Assert.False(t.Columns[2].Checked); // unknown source type: left out until the user picks one
			t.Checked = false;
			t.MigrateData = true;
			t.Columns[1].Checked = false;
			t.Columns[1].Width = 80;
			t.Columns[2].Checked = true;
			t.Columns[2].Type = (int)MigrationDataType.sqlNText;
			t.Indexes[0].Checked = false;
			t.ForeignKeys[0].Checked = false;
			t.Constraints[0].Body = "Id > 10";
			db.Views[0].Checked = false;
			// GetTempFileName creates an empty file, which Save overwrites.
			string file = Path.GetTempFileName();
			try
			{
				db.Save(file);

				var again = source();
				// Load matches tables and views by position, so it needs the same counts as the
				// saved file.
				Assert.True(again.Load(file));
				TableStructure a = again.Tables[0];
				Assert.False(a.Checked);
				Assert.True(a.MigrateData);
				Assert.False(a.Columns[1].Checked);
				Assert.Equal(80, a.Columns[1].Width);
				Assert.True(a.Columns[2].Checked);
				Assert.Equal((int)MigrationDataType.sqlNText, a.Columns[2].Type);
				Assert.False(a.Indexes[0].Checked);
				Assert.False(a.ForeignKeys[0].Checked);
				Assert.Equal("Id > 10", a.Constraints[0].Body);
				Assert.False(again.Views[0].Checked);

				// a source whose shape changed does not take the selection
				Assert.False(new DatabaseStructure(new TableStructure[0], again.Views).Load(file));
			}
			finally
			{
				File.Delete(file);
			}
		}

		[Fact]
		public void ViewConvertsAndGeneratesItsScript()
		{
			// The dbo. prefix is dropped from the name, and the third argument becomes the
			// DESCRIPTION.
			var source = new ViewStructure("dbo.Paid Orders", "SELECT Id FROM Orders WHERE Paid = 1", "paid only");
			// sqlServer, 100, names the source engine rather than a type code.
			ViewStructure view = source.Convert((int)MigrationDataType.sqlServer);
			const string script = "CREATE VIEW [Paid Orders] DESCRIPTION [paid only]\r\nAS\r\nSELECT Id FROM Orders WHERE Paid = 1;";

			Assert.Equal("Paid Orders", view.Name);
			Assert.Equal(script, view.GenerateSqlScript());
			// the source keeps its SELECT, so converting it again gives the same script
			Assert.Equal(script, source.Convert((int)MigrationDataType.sqlServer).GenerateSqlScript());
		}
	}
}
