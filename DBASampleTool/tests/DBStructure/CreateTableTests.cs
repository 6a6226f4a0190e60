/*
 * Checks end to end that a table script generated from SQL Server and MySQL style column
 * descriptions runs on a fresh VistaDB file. It asserts the converted constraint names in the
 * script and then executes it. It reads the column names and engine types back, and shows through
 * inserts that the default value, the CHECK and the primary key take effect. A unique temporary
 * folder holds the database and is removed in finally.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using VistaDB.Diagnostic;
using VistaDB.Provider;
using Xunit;
using static DBStructure.Tests.ScriptTests;

namespace DBStructure.Tests
{
	public class CreateTableTests
	{
		[Fact]
		public void CreateTableScriptRunsOnNewDatabaseAndTheTableReadsBack()
		{
			// After Convert, hyphens in constraint names become underscores (PK-Orders gives
			// PK_Orders), and dbo.Orders is created as [Orders]. The Currency column reads back as
			// MONEY and the MySQL timestamp as DATETIME.
			var orders = new TableStructure(
				new[] {
					Sql("Id", "int", 4, false),
					Sql("Name", "nvarchar", 50, true, "none"),
					Sql("Notes", "varchar", -1), // no width: becomes TEXT
					new ColumnStructure("Price", null, OleDbType.Currency, false, false, 8, 0, false, null, null, null, false, true, null, false, false, false, false),
					new ColumnStructure("Created", null, "timestamp", false, false, 0, 0, false, null, null, null, false, true, null, false, false, false, false), // MySQL
					Sql("Shape", "geometry", 0) }, // no engine type: left out
				new[] { Index("PK-Orders", "Id", true, true), Index("UQ-Name", "Name", true, false), Index("IX-Created", "Created", false, false) },
				new ForeignKeyStructure[0],
				new[] { new ConstraintStructure("CK-Price", "Price >= 0", null) },
				"dbo.Orders", null).Convert();

			string script = orders.GenerateSqlScript(false, null, CultureInfo.InvariantCulture);
			Assert.Contains("CONSTRAINT [PK_Orders] PRIMARY KEY ([Id]),", script);
			Assert.Contains("CONSTRAINT [UQ_Name] UNIQUE ([Name]),", script);
			Assert.Contains("CONSTRAINT [CK_Price] CHECK (Price >= 0));", script);

			// The GUID in "N" format, 32 hex digits, gives each run its own folder.
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			string file = Path.Combine(dir, "orders.vdb5");
			// Creates the empty file named in the connection string and releases its handle at
			// once.
			File.Create(file).Dispose();
			try
			{
				using (var conn = new VistaDBConnection("Data Source=" + file))
				{
					conn.Open();
					new VistaDBCommand(script, conn).ExecuteNonQuery();

					var columns = new List<string>();
					using (var reader = new VistaDBCommand("SELECT * FROM [Orders]", conn).ExecuteReader())
						for (int i = 0; i < reader.FieldCount; i++)
							columns.Add(reader.GetName(i) + " " + reader.GetDataTypeName(i));
					// Columns come back in declaration order; Shape, with no engine type, is
					// absent.
					Assert.Equal(new[] { "Id INT", "Name NVARCHAR (50)", "Notes TEXT", "Price MONEY", "Created DATETIME" }, columns);

					// Name is left out, so its default 'none' fills it, as the next line asserts.
					new VistaDBCommand("INSERT INTO [Orders] ([Id], [Price]) VALUES (1, 2.5)", conn).ExecuteNonQuery();
					Assert.Equal("none", new VistaDBCommand("SELECT [Name] FROM [Orders]", conn).ExecuteScalar());
					// A price of -1 breaks CK_Price, and the next insert repeats Id 1, breaking
					// the primary key.
					Assert.Throws<VistaDBException>(() => new VistaDBCommand("INSERT INTO [Orders] ([Id], [Price]) VALUES (2, -1)", conn).ExecuteNonQuery());
					Assert.Throws<VistaDBException>(() => new VistaDBCommand("INSERT INTO [Orders] ([Id], [Price]) VALUES (1, 3)", conn).ExecuteNonQuery());
				}
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}
	}
}
