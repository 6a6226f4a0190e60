// Stand-in for the embedded database engine's SQL table functions GetViews(), GetViewColumns(name),
// sp_stored_procedures() and sp_udf(): each is an SQLite eponymous virtual table (registered on every
// connection through sqlite3_auto_extension) whose rows are read from the file's own catalog.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace VistaDB.DDA
{
    internal static class TableFunctions
    {
        const string Lib = "sqlite3";
        const int SQLITE_OK = 0, SQLITE_ERROR = 1, SQLITE_ROW = 100;
        const int SQLITE_INTEGER = 1, SQLITE_FLOAT = 2, SQLITE_NULL = 5;

        sealed class Function
        {
            public string Name;
            public string[] Columns;   // "NAME TYPE"
            public bool TakesArgument;
            public Func<IntPtr, string, List<object[]>> Rows;
        }

        sealed class Cursor
        {
            public Function Function;
            public IntPtr Db;
            public string Argument;
            public List<object[]> Rows = new List<object[]>();
            public int Position;
        }

        static readonly Function[] functions =
        {
            new Function { Name = "GetViews", Columns = new[] { "VIEW_NAME TEXT", "VIEW_DEFINITION TEXT", "DESCRIPTION TEXT" }, Rows = Views },
            new Function { Name = "GetViewColumns", TakesArgument = true, Rows = ViewColumns, Columns = new[] {
                "COLUMN_NAME TEXT", "BASE_COLUMN_NAME TEXT", "DATA_TYPE_NAME TEXT", "IS_EXTENDED_TYPE BOOLEAN", "COLUMN_SIZE INTEGER",
                "CODE_PAGE INTEGER", "ENCRYPTED BOOLEAN", "COLUMN_CAPTION TEXT", "COLUMN_DESCRIPTION TEXT", "IS_UNIQUE BOOLEAN",
                "IS_KEY BOOLEAN", "ALLOW_NULL BOOLEAN", "IDENTITY_VALUE TEXT", "IDENTITY_STEP TEXT", "IDENTITY_SEED TEXT",
                "DEFAULT_VALUE TEXT", "USE_DEFVAL_IN_UPDATE BOOLEAN" } },
            new Function { Name = "sp_stored_procedures", Columns = StoredCodeColumns, Rows = (db, a) => StoredCode(db, false) },
            new Function { Name = "sp_udf", Columns = StoredCodeColumns, Rows = (db, a) => StoredCode(db, true) },
        };

        static string[] StoredCodeColumns
        {
            get
            {
                return new[] { "PROC_NAME TEXT", "PROC_DESCRIPTION TEXT", "PROC_BODY TEXT", "PARAM_ORDER INTEGER", "PARAM_NAME TEXT",
                    "PARAM_TYPE INTEGER", "PARAM_IS_OUT BOOLEAN", "PARAM_DEFAULT TEXT", "RETURN_TYPE INT" };
            }
        }

        // ---- rows of each function ----

        static List<object[]> Views(IntPtr db, string arg)
        {
            bool meta = Query(db, "SELECT 1 FROM sqlite_master WHERE name='" + DirectDataAccess.MetaTable + "'").Count > 0;
            var rows = new List<object[]>();
            foreach (var r in Query(db, "SELECT name, sql" + (meta ? ", (SELECT value FROM " + DirectDataAccess.MetaTable + " WHERE name = 'view:' || m.name)" : ", ''")
                + " FROM sqlite_master m WHERE type='view' ORDER BY name"))
            {
                rows.Add(new object[] { r[0], Definition(Convert.ToString(r[1])), r[2] ?? "" });
            }
            return rows;
        }

        // The SELECT of a view's CREATE VIEW statement
        static string Definition(string sql)
        {
            Match m = Regex.Match(sql, @"\sAS\s", RegexOptions.IgnoreCase);
            return m.Success ? sql.Substring(m.Index + m.Length).Trim() : sql;
        }

        // The base column of each view column is the name its SELECT gives the column (a view's
        // column list renames them).
        static List<object[]> ViewColumns(IntPtr db, string view)
        {
            var rows = new List<object[]>();
            if (view == null)
                return rows;
            var baseNames = new List<string>();
            foreach (var r in Query(db, "SELECT sql FROM sqlite_master WHERE type = 'view' AND name = '" + view.Replace("'", "''") + "'"))
                baseNames = ColumnNames(db, Definition(Convert.ToString(r[0])));
            foreach (var r in Query(db, "PRAGMA table_info([" + view.Replace("]", "]]") + "])"))
            {
                int length;
                VistaDBType type = TypeMap.FromDeclared(Convert.ToString(r[2]), out length);
                int ordinal = Convert.ToInt32(r[0]);
                rows.Add(new object[] { r[1], ordinal < baseNames.Count ? baseNames[ordinal] : r[1], type.ToString(), TypeMap.IsExtended(type) ? 1L : 0L, (long)length,
                    0L, 0L, "", "", 0L, Convert.ToInt64(r[5]) > 0 ? 1L : 0L, Convert.ToInt64(r[3]) == 0 ? 1L : 0L,
                    null, null, null, r[4], 0L });
            }
            return rows;
        }

        // Stored procedures and functions kept by the engine in __vdb_code / __vdb_code_params:
        // one row for each procedure with no parameter order (-1), and one for each parameter.
        static List<object[]> StoredCode(IntPtr db, bool functionsOnly)
        {
            var rows = new List<object[]>();
            if (Query(db, "SELECT 1 FROM sqlite_master WHERE name='__vdb_code'").Count == 0)
                return rows;
            string kind = functionsOnly ? "1" : "0";
            foreach (var r in Query(db, "SELECT name, description, body, return_type FROM __vdb_code WHERE is_function = " + kind + " ORDER BY name"))
            {
                rows.Add(new object[] { r[0], r[1], r[2], -1L, null, null, null, null, r[3] });
                foreach (var p in Query(db, "SELECT ord, name, type, is_out, default_value FROM __vdb_code_params WHERE proc = '"
                    + Convert.ToString(r[0]).Replace("'", "''") + "' ORDER BY ord"))
                    rows.Add(new object[] { r[0], r[1], r[2], p[0], p[1], p[2], p[3], p[4], r[3] });
            }
            return rows;
        }

        // ---- raw queries on the connection the virtual table lives in ----

        static List<object[]> Query(IntPtr db, string sql)
        {
            var rows = new List<object[]>();
            IntPtr stmt, tail;
            byte[] text = Encoding.UTF8.GetBytes(sql + "\0");
            if (sqlite3_prepare_v2(db, text, -1, out stmt, out tail) != SQLITE_OK)
                throw new InvalidOperationException(Marshal.PtrToStringAnsi(sqlite3_errmsg(db)));
            try
            {
                int n = sqlite3_column_count(stmt);
                while (sqlite3_step(stmt) == SQLITE_ROW)
                {
                    var row = new object[n];
                    for (int i = 0; i < n; i++)
                        switch (sqlite3_column_type(stmt, i))
                        {
                            case SQLITE_NULL: row[i] = null; break;
                            case SQLITE_INTEGER: row[i] = sqlite3_column_int64(stmt, i); break;
                            case SQLITE_FLOAT: row[i] = sqlite3_column_double(stmt, i); break;
                            default: row[i] = Utf8(sqlite3_column_text(stmt, i)); break;
                        }
                    rows.Add(row);
                }
            }
            finally
            {
                sqlite3_finalize(stmt);
            }
            return rows;
        }

        static List<string> ColumnNames(IntPtr db, string sql)
        {
            var names = new List<string>();
            IntPtr stmt, tail;
            if (sqlite3_prepare_v2(db, Encoding.UTF8.GetBytes(sql + "\0"), -1, out stmt, out tail) != SQLITE_OK)
                return names;
            for (int i = 0; i < sqlite3_column_count(stmt); i++)
                names.Add(Utf8(sqlite3_column_name(stmt, i)));
            sqlite3_finalize(stmt);
            return names;
        }

        static string Utf8(IntPtr p)
        {
            if (p == IntPtr.Zero)
                return null;
            int len = 0;
            while (Marshal.ReadByte(p, len) != 0)
                len++;
            byte[] bytes = new byte[len];
            Marshal.Copy(p, bytes, 0, len);
            return Encoding.UTF8.GetString(bytes);
        }

        // ---- the virtual table module ----

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int EntryPoint(IntPtr db, IntPtr errMsg, IntPtr api);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int ConnectFn(IntPtr db, IntPtr aux, int argc, IntPtr argv, out IntPtr vtab, IntPtr err);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int PtrFn(IntPtr p);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int BestIndexFn(IntPtr vtab, IntPtr info);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int OpenFn(IntPtr vtab, out IntPtr cursor);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int FilterFn(IntPtr cursor, int idxNum, IntPtr idxStr, int argc, IntPtr argv);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int ColumnFn(IntPtr cursor, IntPtr ctx, int i);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int RowidFn(IntPtr cursor, out long rowid);

        static readonly Dictionary<IntPtr, Function> vtabs = new Dictionary<IntPtr, Function>();
        static readonly Dictionary<IntPtr, IntPtr> vtabDb = new Dictionary<IntPtr, IntPtr>();
        static readonly Dictionary<IntPtr, Cursor> cursors = new Dictionary<IntPtr, Cursor>();
        static readonly List<Delegate> keep = new List<Delegate>();
        static IntPtr module;
        static bool registered;

        // Registers the functions for every SQLite connection opened from now on.
        internal static void Register()
        {
            lock (vtabs)
            {
                if (registered)
                    return;
                registered = true;
                Delegate[] fns =
                {
                    null,                                   // xCreate: eponymous only
                    new ConnectFn(Connect), new BestIndexFn(BestIndex), new PtrFn(Disconnect), new PtrFn(Disconnect),
                    new OpenFn(Open), new PtrFn(Close), new FilterFn(Filter), new PtrFn(Next), new PtrFn(Eof),
                    new ColumnFn(Column), new RowidFn(Rowid)
                };
                module = Marshal.AllocHGlobal(8 + 19 * IntPtr.Size);
                for (int i = 0; i < 8 + 19 * IntPtr.Size; i++)
                    Marshal.WriteByte(module, i, 0);
                for (int i = 0; i < fns.Length; i++)
                    if (fns[i] != null)
                    {
                        keep.Add(fns[i]);
                        Marshal.WriteIntPtr(module, 8 + i * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(fns[i]));
                    }
                var entry = new EntryPoint(OnConnection);
                keep.Add(entry);
                sqlite3_auto_extension(Marshal.GetFunctionPointerForDelegate(entry));
            }
        }

        static int OnConnection(IntPtr db, IntPtr errMsg, IntPtr api)
        {
            for (int i = 0; i < functions.Length; i++)
                sqlite3_create_module(db, functions[i].Name, module, (IntPtr)i);
            return SQLITE_OK;
        }

        static int Connect(IntPtr db, IntPtr aux, int argc, IntPtr argv, out IntPtr vtab, IntPtr err)
        {
            Function f = functions[(int)aux];
            string ddl = "CREATE TABLE x(" + string.Join(", ", f.Columns) + (f.TakesArgument ? ", arg HIDDEN" : "") + ")";
            vtab = IntPtr.Zero;
            int rc = sqlite3_declare_vtab(db, ddl);
            if (rc != SQLITE_OK)
                return rc;
            vtab = Marshal.AllocHGlobal(3 * IntPtr.Size);
            for (int i = 0; i < 3 * IntPtr.Size; i++)
                Marshal.WriteByte(vtab, i, 0);
            lock (vtabs)
            {
                vtabs[vtab] = f;
                vtabDb[vtab] = db;
            }
            return SQLITE_OK;
        }

        static int Disconnect(IntPtr vtab)
        {
            lock (vtabs)
            {
                vtabs.Remove(vtab);
                vtabDb.Remove(vtab);
            }
            Marshal.FreeHGlobal(vtab);
            return SQLITE_OK;
        }

        // The function's argument is the hidden column's equality constraint.
        static int BestIndex(IntPtr vtab, IntPtr info)
        {
            Function f;
            lock (vtabs) f = vtabs[vtab];
            int n = Marshal.ReadInt32(info, 0);
            IntPtr constraints = Marshal.ReadIntPtr(info, 8);
            IntPtr usage = Marshal.ReadIntPtr(info, 32);
            int hidden = f.Columns.Length;
            int idxNum = 0;
            for (int i = 0; i < n; i++)
            {
                int column = Marshal.ReadInt32(constraints, i * 12);
                byte op = Marshal.ReadByte(constraints, i * 12 + 4);
                byte usable = Marshal.ReadByte(constraints, i * 12 + 5);
                if (f.TakesArgument && column == hidden && op == 2 && usable != 0)
                {
                    Marshal.WriteInt32(usage, i * 8, 1);
                    Marshal.WriteByte(usage, i * 8 + 4, 1);
                    idxNum = 1;
                }
            }
            Marshal.WriteInt32(info, 40, idxNum);
            Marshal.WriteInt64(info, 64, BitConverter.DoubleToInt64Bits(idxNum == 1 || !f.TakesArgument ? 1.0 : 1e9));
            return SQLITE_OK;
        }

        static int Open(IntPtr vtab, out IntPtr cursor)
        {
            cursor = Marshal.AllocHGlobal(IntPtr.Size);
            Marshal.WriteIntPtr(cursor, IntPtr.Zero);
            lock (vtabs)
                cursors[cursor] = new Cursor { Function = vtabs[vtab], Db = vtabDb[vtab] };
            return SQLITE_OK;
        }

        static int Close(IntPtr cursor)
        {
            lock (vtabs) cursors.Remove(cursor);
            Marshal.FreeHGlobal(cursor);
            return SQLITE_OK;
        }

        static Cursor Get(IntPtr cursor)
        {
            lock (vtabs) return cursors[cursor];
        }

        static int Filter(IntPtr cursor, int idxNum, IntPtr idxStr, int argc, IntPtr argv)
        {
            Cursor c = Get(cursor);
            try
            {
                c.Argument = argc > 0 ? Utf8(sqlite3_value_text(Marshal.ReadIntPtr(argv))) : null;
                c.Rows = c.Function.Rows(c.Db, c.Argument);
                c.Position = 0;
                return SQLITE_OK;
            }
            catch (Exception)
            {
                return SQLITE_ERROR;
            }
        }

        static int Next(IntPtr cursor) { Get(cursor).Position++; return SQLITE_OK; }

        static int Eof(IntPtr cursor)
        {
            Cursor c = Get(cursor);
            return c.Position >= c.Rows.Count ? 1 : 0;
        }

        static int Column(IntPtr cursor, IntPtr ctx, int i)
        {
            Cursor c = Get(cursor);
            object value = i < c.Function.Columns.Length ? c.Rows[c.Position][i] : c.Argument;
            if (value == null)
                sqlite3_result_null(ctx);
            else if (value is long)
                sqlite3_result_int64(ctx, (long)value);
            else if (value is double)
                sqlite3_result_double(ctx, (double)value);
            else
            {
                byte[] bytes = Encoding.UTF8.GetBytes(Convert.ToString(value));
                sqlite3_result_text(ctx, bytes, bytes.Length, new IntPtr(-1));
            }
            return SQLITE_OK;
        }

        static int Rowid(IntPtr cursor, out long rowid)
        {
            rowid = Get(cursor).Position;
            return SQLITE_OK;
        }

        [DllImport(Lib)] static extern int sqlite3_auto_extension(IntPtr entry);
        [DllImport(Lib)] static extern int sqlite3_create_module(IntPtr db, [MarshalAs(UnmanagedType.LPStr)] string name, IntPtr module, IntPtr aux);
        [DllImport(Lib)] static extern int sqlite3_declare_vtab(IntPtr db, [MarshalAs(UnmanagedType.LPStr)] string sql);
        [DllImport(Lib)] static extern int sqlite3_prepare_v2(IntPtr db, byte[] sql, int len, out IntPtr stmt, out IntPtr tail);
        [DllImport(Lib)] static extern int sqlite3_step(IntPtr stmt);
        [DllImport(Lib)] static extern int sqlite3_finalize(IntPtr stmt);
        [DllImport(Lib)] static extern int sqlite3_column_count(IntPtr stmt);
        [DllImport(Lib)] static extern int sqlite3_column_type(IntPtr stmt, int i);
        [DllImport(Lib)] static extern long sqlite3_column_int64(IntPtr stmt, int i);
        [DllImport(Lib)] static extern double sqlite3_column_double(IntPtr stmt, int i);
        [DllImport(Lib)] static extern IntPtr sqlite3_column_text(IntPtr stmt, int i);
        [DllImport(Lib)] static extern IntPtr sqlite3_column_name(IntPtr stmt, int i);
        [DllImport(Lib)] static extern IntPtr sqlite3_errmsg(IntPtr db);
        [DllImport(Lib)] static extern IntPtr sqlite3_value_text(IntPtr value);
        [DllImport(Lib)] static extern void sqlite3_result_null(IntPtr ctx);
        [DllImport(Lib)] static extern void sqlite3_result_int64(IntPtr ctx, long value);
        [DllImport(Lib)] static extern void sqlite3_result_double(IntPtr ctx, double value);
        [DllImport(Lib)] static extern void sqlite3_result_text(IntPtr ctx, byte[] value, int len, IntPtr destructor);
    }
}
