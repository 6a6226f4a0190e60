// Stand-in for the embedded database engine's entry point and its direct data access (DDA):
// creates, opens, packs and repairs database files. A database file is an SQLite file (through
// Mono.Data.Sqlite); what SQLite does not hold itself (password, description, culture, case
// sensitivity) is kept in the file's own table __vdb_meta.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using Mono.Data.Sqlite;
using VistaDB.Diagnostic;

namespace VistaDB.DDA
{
    public sealed class VistaDBEngine
    {
        public static readonly VistaDBEngine Connections = new VistaDBEngine();

        VistaDBEngine() { }

        public IVistaDBDDA OpenDDA()
        {
            TableFunctions.Register();
            return new DirectDataAccess();
        }
    }

    internal sealed class DirectDataAccess : IVistaDBDDA
    {
        internal const int ErrorInvalidPassword = 116;
        internal const int ErrorFormatChanged = 50;
        internal const int ErrorFileExists = 121;
        internal const int ErrorFileNotFound = 122;
        internal const int ErrorLocked = 123;
        internal const int ErrorReadOnly = 124;
        internal const int ErrorTableExists = 145;
        internal const string MetaTable = "__vdb_meta";
        const string FormatVersion = "5";

        // Files open in this process: full path -> number of opens, and whether one is exclusive.
        static readonly Dictionary<string, int> openCount = new Dictionary<string, int>(StringComparer.Ordinal);
        static readonly HashSet<string> exclusiveOpen = new HashSet<string>(StringComparer.Ordinal);

        internal static VistaDBException Error(int code, string text)
        {
            var ex = new VistaDBException(code, text);
            Logging.Error(Logging.LogCategoryEngine, ex, text);
            return ex;
        }

        static bool IsReadOnly(VistaDBDatabaseOpenMode mode)
        {
            return mode != VistaDBDatabaseOpenMode.ExclusiveReadWrite && mode != VistaDBDatabaseOpenMode.NonexclusiveReadWrite;
        }

        static bool IsExclusive(VistaDBDatabaseOpenMode mode)
        {
            return mode == VistaDBDatabaseOpenMode.ExclusiveReadWrite || mode == VistaDBDatabaseOpenMode.ExclusiveReadOnly;
        }

        internal static string HashPassword(string password)
        {
            if (string.IsNullOrEmpty(password))
                return "";
            using (var sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(password)));
        }

        // A file another process holds fails within a second; an open database then waits
        // SQLite's usual 30 seconds for a lock.
        internal static SqliteConnection Connect(string path, bool readOnly)
        {
            var conn = new SqliteConnection("Data Source=" + path + ";Version=3;Pooling=False;Default Timeout=1" + (readOnly ? ";Read Only=True" : ""));
            conn.Open();
            Execute(conn, "PRAGMA foreign_keys = ON");
            return conn;
        }

        internal static object Scalar(SqliteConnection conn, string sql, params object[] args)
        {
            using (var cmd = Command(conn, sql, args))
                return cmd.ExecuteScalar();
        }

        internal static int Execute(SqliteConnection conn, string sql, params object[] args)
        {
            using (var cmd = Command(conn, sql, args))
                return cmd.ExecuteNonQuery();
        }

        internal static SqliteCommand Command(SqliteConnection conn, string sql, object[] args)
        {
            var cmd = new SqliteCommand(sql, conn);
            for (int i = 0; i < args.Length; i++)
                cmd.Parameters.Add(new SqliteParameter("@p" + i, args[i] ?? DBNull.Value));
            return cmd;
        }

        internal static Dictionary<string, string> ReadMeta(SqliteConnection conn)
        {
            if (Convert.ToInt32(Scalar(conn, "SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name=@p0", MetaTable)) == 0)
                return null;
            var meta = new Dictionary<string, string>();
            using (var cmd = Command(conn, "SELECT name, value FROM " + MetaTable, new object[0]))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                    meta[r.GetString(0)] = r.IsDBNull(1) ? null : r.GetString(1);
            return meta;
        }

        internal static void WriteMeta(SqliteConnection conn, string name, string value)
        {
            Execute(conn, "INSERT OR REPLACE INTO " + MetaTable + " (name, value) VALUES (@p0, @p1)", name, value);
        }

        static void CheckPassword(Dictionary<string, string> meta, string password, string fileName)
        {
            string stored;
            if (meta.TryGetValue("password", out stored) && !string.IsNullOrEmpty(stored) && stored != HashPassword(password))
                throw Error(ErrorInvalidPassword, "Invalid or missing password for database " + fileName);
        }

        public IVistaDBDatabase CreateDatabase(string fileName, bool exclusive, string password, int pageSize, int lcid, bool caseSensitive)
        {
            string path = Path.GetFullPath(fileName);
            if (File.Exists(path))
                throw Error(ErrorFileExists, "Database file already exists: " + path);
            try
            {
                using (var conn = Connect(path, false))
                {
                    Execute(conn, "PRAGMA page_size = " + PageBytes(pageSize));
                    Execute(conn, "CREATE TABLE " + MetaTable + " (name TEXT PRIMARY KEY, value TEXT)");
                    WriteMeta(conn, "version", FormatVersion);
                    WriteMeta(conn, "password", HashPassword(password));
                    WriteMeta(conn, "lcid", lcid.ToString(CultureInfo.InvariantCulture));
                    WriteMeta(conn, "casesensitive", caseSensitive ? "1" : "0");
                    WriteMeta(conn, "description", "");
                }
            }
            catch (SqliteException ex)
            {
                throw VistaDBException.From(ex, "Cannot create database " + path);
            }
            if (Logging.LogNormal) Logging.Info(Logging.LogCategoryEngine, "Create database", path);
            return OpenDatabase(path, exclusive ? VistaDBDatabaseOpenMode.ExclusiveReadWrite : VistaDBDatabaseOpenMode.NonexclusiveReadWrite, password);
        }

        // Page size is given in KB, as the editor shows it; SQLite takes bytes (512..65536).
        static int PageBytes(int pageSize)
        {
            int bytes = pageSize * 1024;
            return bytes < 1024 ? 1024 : bytes > 65536 ? 65536 : bytes;
        }

        public IVistaDBDatabase OpenDatabase(string fileName, VistaDBDatabaseOpenMode mode, string password)
        {
            string path = Path.GetFullPath(fileName);
            if (!File.Exists(path))
                throw Error(ErrorFileNotFound, "Database file not found: " + path);
            lock (openCount)
            {
                int count;
                openCount.TryGetValue(path, out count);
                if (exclusiveOpen.Contains(path) || (count > 0 && IsExclusive(mode)))
                    throw Error(ErrorLocked, "Database is opened exclusively by another connection: " + path);
                SqliteConnection conn = null;
                try
                {
                    conn = Connect(path, IsReadOnly(mode) && !IsExclusive(mode));
                    // An exclusive open holds the file against other processes too: in SQLite's
                    // exclusive locking mode the lock taken here stays until the close (read-only
                    // through query_only).
                    if (IsExclusive(mode))
                        Execute(conn, "PRAGMA locking_mode = EXCLUSIVE; BEGIN EXCLUSIVE; COMMIT" + (IsReadOnly(mode) ? "; PRAGMA query_only = 1" : ""));
                    var meta = ReadMeta(conn);
                    conn.DefaultTimeout = 30;
                    if (meta == null)
                        throw Error(ErrorFormatChanged, "Unable to update structures: the database format has changed, pack the database: " + path);
                    CheckPassword(meta, password, path);
                    var db = new Database(path, mode, conn, meta);
                    openCount[path] = count + 1;
                    if (IsExclusive(mode))
                        exclusiveOpen.Add(path);
                    if (Logging.LogNormal) Logging.Info(Logging.LogCategoryEngine, "Open database", path + " (" + mode + ")");
                    return db;
                }
                catch (Exception ex)
                {
                    if (conn != null)
                        conn.Dispose();
                    throw VistaDBException.From(Held(ex, "Database is opened exclusively by another connection: " + path), "Cannot open database " + path);
                }
            }
        }

        // SQLite's "database is locked" (busy): another process holds the file.
        static Exception Held(Exception ex, string text)
        {
            var busy = ex as SqliteException;
            return busy != null && busy.ErrorCode == SQLiteErrorCode.Busy ? Error(ErrorLocked, text) : ex;
        }

        internal static void Released(string path, VistaDBDatabaseOpenMode mode)
        {
            lock (openCount)
            {
                int count;
                if (openCount.TryGetValue(path, out count))
                {
                    if (count <= 1) openCount.Remove(path); else openCount[path] = count - 1;
                }
                if (IsExclusive(mode))
                    exclusiveOpen.Remove(path);
            }
        }

        // Isolated storage is the file system here: the file is opened where it is named.
        public IVistaDBDatabase OpenIsolatedDatabase(string fileName, VistaDBDatabaseOpenMode mode, string password)
        {
            return OpenDatabase(fileName, mode, password);
        }

        // Rewrites the file (VACUUM) with the given page size, and with the new password, culture
        // and case sensitivity; a plain SQLite file gets the engine's table here.
        public void PackDatabase(string fileName, string oldPassword, string newPassword, int pageSize, int lcid, bool caseSensitive, bool backup, OperationCallbackDelegate callback)
        {
            // In this stub the backup flag is ignored and no copy of the file is made before the
            // VACUUM rewrites it; in the library, setting it asks for a backup copy of the
            // original database.
            Pack(fileName, oldPassword, newPassword, pageSize, lcid, caseSensitive, callback);
        }

        public void PackDatabase(string fileName, string password, bool backup, OperationCallbackDelegate callback)
        {
            // In this stub the backup flag is ignored here too. Passing 0 and -1 with a null case
            // flag keeps the stored page size, culture and case sensitivity, and the same password
            // is checked and written back.
            Pack(fileName, password, password, 0, -1, null, callback);
        }

        void Pack(string fileName, string oldPassword, string newPassword, int pageSize, int lcid, bool? caseSensitive, OperationCallbackDelegate callback)
        {
            string path = Path.GetFullPath(fileName);
            if (!File.Exists(path))
                throw Error(ErrorFileNotFound, "Database file not found: " + path);
            lock (openCount)
                if (openCount.ContainsKey(path))
                    throw Error(ErrorLocked, "Database is in use and cannot be packed: " + path);
            try
            {
                Progress(callback, "Pack", 0);
                using (var conn = Connect(path, false))
                {
                    var meta = ReadMeta(conn);
                    if (meta == null)
                    {
                        Execute(conn, "CREATE TABLE " + MetaTable + " (name TEXT PRIMARY KEY, value TEXT)");
                        WriteMeta(conn, "lcid", CultureInfo.CurrentCulture.LCID.ToString(CultureInfo.InvariantCulture));
                        WriteMeta(conn, "casesensitive", "0");
                        WriteMeta(conn, "description", "");
                    }
                    else
                        CheckPassword(meta, oldPassword, path);
                    WriteMeta(conn, "version", FormatVersion);
                    WriteMeta(conn, "password", HashPassword(newPassword));
                    if (lcid >= 0)
                        WriteMeta(conn, "lcid", lcid.ToString(CultureInfo.InvariantCulture));
                    if (caseSensitive.HasValue)
                        WriteMeta(conn, "casesensitive", caseSensitive.Value ? "1" : "0");
                    Progress(callback, "Pack", 30);
                    if (pageSize > 0)
                        Execute(conn, "PRAGMA page_size = " + PageBytes(pageSize));
                    Execute(conn, "VACUUM");
                }
                Progress(callback, "Pack", 100);
                if (Logging.LogNormal) Logging.Info(Logging.LogCategoryPack, "Pack database", path);
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(Held(ex, "Database is in use and cannot be packed: " + path), "Cannot pack database " + path);
            }
        }

        // Checks the file, rebuilds its indexes and rewrites it; fails when SQLite still finds damage.
        public void RepairDatabase(string fileName, string password, OperationCallbackDelegate callback)
        {
            string path = Path.GetFullPath(fileName);
            if (!File.Exists(path))
                throw Error(ErrorFileNotFound, "Database file not found: " + path);
            try
            {
                Progress(callback, "Repair", 0);
                using (var conn = Connect(path, false))
                {
                    var meta = ReadMeta(conn);
                    if (meta != null)
                        CheckPassword(meta, password, path);
                    Execute(conn, "REINDEX");
                    Progress(callback, "Repair", 40);
                    Execute(conn, "VACUUM");
                    Progress(callback, "Repair", 80);
                    string check = Convert.ToString(Scalar(conn, "PRAGMA integrity_check"));
                    if (check != "ok")
                        throw Error(0, "Database could not be repaired: " + check);
                }
                Progress(callback, "Repair", 100);
                if (Logging.LogNormal) Logging.Info(Logging.LogCategoryStorage, "Repair database", path);
            }
            catch (Exception ex)
            {
                throw VistaDBException.From(ex, "Cannot repair database " + path);
            }
        }

        static void Progress(OperationCallbackDelegate callback, string operation, int percent)
        {
            if (callback != null)
                callback(operation, percent);
        }

        public void Dispose() { }
    }
}
