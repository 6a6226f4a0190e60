// Stand-in for the embedded database engine's CLR hosting catalog: assemblies added to a database,
// CLR procedures and CLR triggers registered from them. SQLite has none of these, so their
// definitions (and an assembly's image) are kept in the file's own tables __vdb_assemblies,
// __vdb_clr_procs and __vdb_clr_triggers; an assembly's public static methods are found by
// reflection. The registered code is not run.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;
using VistaDB.Diagnostic;

namespace VistaDB.DDA
{
    public partial interface IVistaDBDatabase
    {
        void RegisterClrTrigger(string triggerName, string clrMethod, string assemblyName, string tableName, TriggerAction action, string description);
        void UnregisterClrTrigger(string triggerName);
    }

    internal sealed partial class Database
    {
        const string Assemblies = "__vdb_assemblies", ClrProcs = "__vdb_clr_procs", ClrTriggers = "__vdb_clr_triggers";

        void CreateClrCatalog()
        {
            Execute("CREATE TABLE IF NOT EXISTS " + Assemblies + " (name TEXT PRIMARY KEY COLLATE NOCASE, full_name TEXT, runtime_version TEXT, description TEXT, image BLOB)");
            Execute("CREATE TABLE IF NOT EXISTS " + ClrProcs + " (name TEXT PRIMARY KEY COLLATE NOCASE, assembly TEXT, method TEXT, signature TEXT, description TEXT)");
            Execute("CREATE TABLE IF NOT EXISTS " + ClrTriggers + " (name TEXT PRIMARY KEY COLLATE NOCASE, table_name TEXT, assembly TEXT, method TEXT, signature TEXT, action INTEGER, description TEXT)");
        }

        List<object[]> Rows(string table, string where, params object[] args)
        {
            var rows = new List<object[]>();
            if (Convert.ToInt32(Scalar("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name=@p0", table)) == 0)
                return rows;
            using (var cmd = Command("SELECT * FROM " + table + (where == null ? "" : " WHERE " + where) + " ORDER BY name", args))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                {
                    var row = new object[r.FieldCount];
                    r.GetValues(row);
                    rows.Add(row);
                }
            return rows;
        }

        public IVistaDBAssemblyCollection GetAssemblies()
        {
            var all = new ClrCollection();
            foreach (var r in Rows(Assemblies, null))
                all.Add(new AssemblyImpl
                {
                    Name = (string)r[0], FullName = (string)r[1], ImageRuntimeVersion = (string)r[2], Description = (string)r[3],
                    Procedures = new ClrCollection(ClrAssembly.Methods(ClrAssembly.Load((string)r[1], (byte[])r[4]), (string)r[0]))
                });
            return all;
        }

        public void AddAssembly(string name, string fileName, string description)
        {
            if (string.IsNullOrEmpty(name))
                throw DirectDataAccess.Error(0, "An assembly needs a name");
            if (!File.Exists(fileName))
                throw DirectDataAccess.Error(0, "Assembly file not found: " + fileName);
            byte[] image = File.ReadAllBytes(fileName);
            Assembly assembly;
            try
            {
                assembly = Assembly.Load(image);
            }
            catch (BadImageFormatException ex)
            {
                throw new VistaDBException(0, fileName + " is not a .NET assembly", ex);
            }
            CreateClrCatalog();
            if (Rows(Assemblies, "name = @p0", name).Count > 0)
                throw DirectDataAccess.Error(0, "Assembly already exists: " + name);
            Execute("INSERT INTO " + Assemblies + " VALUES (@p0, @p1, @p2, @p3, @p4)",
                name, assembly.FullName, assembly.ImageRuntimeVersion, description ?? "", image);
            if (Logging.LogNormal) Logging.Info(Logging.LogCategoryEngine, "Add assembly", name);
        }

        // Drops an assembly; the procedures and triggers registered from it go with it only when forced.
        public void DropAssembly(string name, bool force)
        {
            if (Rows(Assemblies, "name = @p0", name).Count == 0)
                throw DirectDataAccess.Error(0, "Assembly not found: " + name);
            int used = Rows(ClrProcs, "assembly = @p0 COLLATE NOCASE", name).Count + Rows(ClrTriggers, "assembly = @p0 COLLATE NOCASE", name).Count;
            if (used > 0 && !force)
                throw DirectDataAccess.Error(0, "Assembly " + name + " is in use by " + used + " CLR procedure(s) or trigger(s)");
            if (used > 0)
            {
                Execute("DELETE FROM " + ClrProcs + " WHERE assembly = @p0 COLLATE NOCASE", name);
                Execute("DELETE FROM " + ClrTriggers + " WHERE assembly = @p0 COLLATE NOCASE", name);
            }
            Execute("DELETE FROM " + Assemblies + " WHERE name = @p0", name);
        }

        public IVistaDBClrProcedureCollection GetClrProcedures()
        {
            var all = new ClrCollection();
            foreach (var r in Rows(ClrProcs, null))
                all.Add(new ClrProcImpl { Name = (string)r[0], AssemblyName = (string)r[1], FullHostedName = (string)r[2], Signature = (string)r[3], Description = (string)r[4] });
            return all;
        }

        // The public static method "Namespace.Type.Method" of an added assembly, or an engine error.
        MethodInfo FindClrMethod(string clrMethod, string assemblyName)
        {
            var asm = Rows(Assemblies, "name = @p0", assemblyName);
            if (asm.Count == 0)
                throw DirectDataAccess.Error(0, "Assembly not found: " + assemblyName);
            MethodInfo method = ClrAssembly.Find(ClrAssembly.Load((string)asm[0][1], (byte[])asm[0][4]), clrMethod);
            if (method == null)
                throw DirectDataAccess.Error(0, "Public static method " + clrMethod + " not found in assembly " + assemblyName);
            return method;
        }

        void CheckNewName(string table, string name, string what)
        {
            if (string.IsNullOrEmpty(name))
                throw DirectDataAccess.Error(0, "A " + what + " needs a name");
            if (Rows(table, "name = @p0", name).Count > 0)
                throw DirectDataAccess.Error(0, what + " already exists: " + name);
        }

        public void RegisterClrProcedure(string procedureName, string clrMethod, string assemblyName, string description)
        {
            MethodInfo method = FindClrMethod(clrMethod, assemblyName);
            CreateClrCatalog();
            CheckNewName(ClrProcs, procedureName, "CLR procedure");
            Execute("INSERT INTO " + ClrProcs + " VALUES (@p0, @p1, @p2, @p3, @p4)",
                procedureName, assemblyName, ClrAssembly.HostedName(method), method.ToString(), description ?? "");
        }

        public void UnregisterClrProcedure(string procedureName)
        {
            if (Rows(ClrProcs, "name = @p0", procedureName).Count == 0)
                throw DirectDataAccess.Error(0, "CLR procedure not found: " + procedureName);
            Execute("DELETE FROM " + ClrProcs + " WHERE name = @p0", procedureName);
        }

        public IVistaDBClrTriggerCollection GetClrTriggers() { return Triggers(null); }

        public IVistaDBClrTriggerCollection GetClrTriggers(string tableName) { return Triggers(tableName); }

        ClrCollection Triggers(string tableName)
        {
            var all = new ClrCollection();
            foreach (var r in tableName == null ? Rows(ClrTriggers, null) : Rows(ClrTriggers, "table_name = @p0 COLLATE NOCASE", tableName))
                all.Add(new ClrTriggerImpl
                {
                    Name = (string)r[0], TableName = (string)r[1], AssemblyName = (string)r[2], FullHostedName = (string)r[3],
                    Signature = (string)r[4], TriggerAction = (TriggerAction)Convert.ToInt32(r[5]), Description = (string)r[6]
                });
            return all;
        }

        public void RegisterClrTrigger(string triggerName, string clrMethod, string assemblyName, string tableName, TriggerAction action, string description)
        {
            if (tableName == null || !TableExists(tableName))
                throw DirectDataAccess.Error(0, "Table not found: " + tableName);
            if (action == 0)
                throw DirectDataAccess.Error(0, "A trigger needs at least one of insert, update and delete");
            MethodInfo method = FindClrMethod(clrMethod, assemblyName);
            CreateClrCatalog();
            CheckNewName(ClrTriggers, triggerName, "CLR trigger");
            Execute("INSERT INTO " + ClrTriggers + " VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                triggerName, tableName, assemblyName, ClrAssembly.HostedName(method), method.ToString(), (int)action, description ?? "");
        }

        // A dropped table's triggers go with it.
        internal void DropClrTriggers(string tableName)
        {
            if (Rows(ClrTriggers, "table_name = @p0 COLLATE NOCASE", tableName).Count > 0)
                Execute("DELETE FROM " + ClrTriggers + " WHERE table_name = @p0 COLLATE NOCASE", tableName);
        }

        public void UnregisterClrTrigger(string triggerName)
        {
            if (Rows(ClrTriggers, "name = @p0", triggerName).Count == 0)
                throw DirectDataAccess.Error(0, "CLR trigger not found: " + triggerName);
            Execute("DELETE FROM " + ClrTriggers + " WHERE name = @p0", triggerName);
        }
    }

    // Loads an added assembly's image once per process and reads its public static methods.
    internal static class ClrAssembly
    {
        static readonly Dictionary<string, Assembly> loaded = new Dictionary<string, Assembly>();

        internal static Assembly Load(string fullName, byte[] image)
        {
            string key = fullName + "/" + image.Length;
            lock (loaded)
            {
                Assembly assembly;
                if (!loaded.TryGetValue(key, out assembly))
                    loaded[key] = assembly = Assembly.Load(image);
                return assembly;
            }
        }

        static IEnumerable<MethodInfo> StaticMethods(Assembly assembly)
        {
            return assembly.GetExportedTypes().SelectMany(t => t.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly))
                .Where(m => !m.IsSpecialName);
        }

        internal static string HostedName(MethodInfo method)
        {
            return method.DeclaringType.FullName + "." + method.Name;
        }

        internal static IEnumerable<ClrProcImpl> Methods(Assembly assembly, string assemblyName)
        {
            return StaticMethods(assembly).Select(m => new ClrProcImpl
            {
                Name = m.Name, AssemblyName = assemblyName, FullHostedName = HostedName(m), Signature = m.ToString(), Description = ""
            });
        }

        internal static MethodInfo Find(Assembly assembly, string hostedName)
        {
            return StaticMethods(assembly).FirstOrDefault(m => HostedName(m) == (hostedName ?? "").Trim());
        }
    }

    internal sealed class AssemblyImpl : IVistaDBAssemblyInformation
    {
        public string Name { get; set; }
        public string FullName { get; set; }
        public string ImageRuntimeVersion { get; set; }
        public string Description { get; set; }
        public IVistaDBClrProcedureCollection Procedures { get; set; }
    }

    internal sealed class ClrProcImpl : IVistaDBClrProcedureInformation
    {
        public string Name { get; set; }
        public string AssemblyName { get; set; }
        public string FullHostedName { get; set; }
        public string Signature { get; set; }
        public string Description { get; set; }
    }

    internal sealed class ClrTriggerImpl : IVistaDBClrTriggerInformation
    {
        public string Name { get; set; }
        public string TableName { get; set; }
        public string AssemblyName { get; set; }
        public string FullHostedName { get; set; }
        public string Signature { get; set; }
        public string Description { get; set; }
        public TriggerAction TriggerAction { get; set; }
    }

    // Assemblies, CLR procedures and CLR triggers kept in the database, in name order; looking up
    // a missing name gives null.
    internal sealed class ClrCollection : IVistaDBAssemblyCollection, IVistaDBClrProcedureCollection, IVistaDBClrTriggerCollection
    {
        readonly List<object> items = new List<object>();

        internal ClrCollection() { }

        internal ClrCollection(IEnumerable<ClrProcImpl> procedures) { items.AddRange(procedures); }

        internal void Add(object item) { items.Add(item); }

        public int Count { get { return items.Count; } }

        T Find<T>(string name, Func<T, string> nameOf)
        {
            return items.OfType<T>().FirstOrDefault(i => string.Equals(nameOf(i), name, StringComparison.OrdinalIgnoreCase));
        }

        IVistaDBAssemblyInformation IVistaDBAssemblyCollection.this[string name] { get { return Find<IVistaDBAssemblyInformation>(name, a => a.Name); } }
        IVistaDBClrProcedureInformation IVistaDBClrProcedureCollection.this[string name] { get { return Find<IVistaDBClrProcedureInformation>(name, p => p.Name); } }
        IVistaDBClrTriggerInformation IVistaDBClrTriggerCollection.this[string name] { get { return Find<IVistaDBClrTriggerInformation>(name, t => t.Name); } }
        IEnumerator<IVistaDBAssemblyInformation> IEnumerable<IVistaDBAssemblyInformation>.GetEnumerator() { return items.OfType<IVistaDBAssemblyInformation>().GetEnumerator(); }
        IEnumerator<IVistaDBClrProcedureInformation> IEnumerable<IVistaDBClrProcedureInformation>.GetEnumerator() { return items.OfType<IVistaDBClrProcedureInformation>().GetEnumerator(); }
        IEnumerator<IVistaDBClrTriggerInformation> IEnumerable<IVistaDBClrTriggerInformation>.GetEnumerator() { return items.OfType<IVistaDBClrTriggerInformation>().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }
}
