// Stand-in for the embedded database engine's stored procedures and user-defined functions in SQL:
// CREATE / ALTER / DROP PROCEDURE and FUNCTION. SQLite has none, so a definition (its text after the
// name, its parameters and a function's return type) is kept in the file's own tables __vdb_code
// and __vdb_code_params, which sp_stored_procedures() and sp_udf() list. The stored code is not run.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;
using VistaDB.DDA;
using VistaDB.Diagnostic;

namespace VistaDB.Provider
{
    public partial class VistaDBCommand
    {
        const string Name = @"(?<name>\[(?:[^\]]|\]\])+\]|[\w.]+)";
        static readonly Regex StoredCodeStatement = new Regex(@"^\s*(?<verb>CREATE|ALTER|DROP)\s+(?<kind>PROCEDURE|PROC|FUNCTION)\s+" + Name + @"(?<rest>.*?)[\s;]*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);
        static readonly Regex Header = new Regex(@"^(?<params>.*?)(?:(?<![@\w])RETURNS\s+(?<returns>.*?))?\s*(?<![@\w])AS(?!\w)(?<body>.*)$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);
        static readonly Regex Parameter = new Regex(@"^\s*(?<name>@\w+)\s+(?:AS\s+)?(?<type>[A-Za-z]+(?:\s*\([\d\s,]*\))?)\s*(?:=\s*(?<default>.*?))?\s*(?<out>OUT|OUTPUT)?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        // Runs the statement when it is one of the stored-code statements; false for any other SQL.
        bool RunStoredCode(out int result)
        {
            result = -1;
            Match m = StoredCodeStatement.Match(CommandText ?? "");
            if (!m.Success)
                return false;
            bool function = m.Groups["kind"].Value.Equals("FUNCTION", StringComparison.OrdinalIgnoreCase);
            string verb = m.Groups["verb"].Value.ToUpperInvariant();
            string name = m.Groups["name"].Value;
            if (name.StartsWith("["))
                name = name.Substring(1, name.Length - 2).Replace("]]", "]");
            string what = function ? "Function" : "Stored procedure";
            using (var cmd = Build())
            using (var tx = transaction == null ? cmd.Connection.BeginTransaction() : null)
            {
                Func<string, object[], object> run = (sql, args) =>
                {
                    cmd.CommandText = sql;
                    cmd.Parameters.Clear();
                    for (int i = 0; i < args.Length; i++)
                        cmd.Parameters.Add(new SqliteParameter("@p" + i, args[i] ?? DBNull.Value));
                    return cmd.ExecuteScalar();
                };
                run("CREATE TABLE IF NOT EXISTS __vdb_code (name TEXT PRIMARY KEY COLLATE NOCASE, description TEXT, body TEXT, return_type INTEGER, is_function INTEGER)", new object[0]);
                run("CREATE TABLE IF NOT EXISTS __vdb_code_params (proc TEXT COLLATE NOCASE, ord INTEGER, name TEXT, type INTEGER, is_out INTEGER, default_value TEXT)", new object[0]);
                object kind = run("SELECT is_function FROM __vdb_code WHERE name = @p0", new object[] { name });
                bool exists = kind != null && Convert.ToInt32(kind) == (function ? 1 : 0);
                if (verb == "CREATE" && kind != null)
                    throw new VistaDBException(0, "An object named " + name + " already exists");
                if (verb != "CREATE" && !exists)
                    throw new VistaDBException(0, what + " not found: " + name);
                string description = verb == "ALTER" ? Convert.ToString(run("SELECT description FROM __vdb_code WHERE name = @p0", new object[] { name })) : "";
                run("DELETE FROM __vdb_code WHERE name = @p0", new object[] { name });
                run("DELETE FROM __vdb_code_params WHERE proc = @p0", new object[] { name });
                if (verb != "DROP")
                {
                    string text = m.Groups["rest"].Value.Trim();
                    Match h = Header.Match(text);
                    if (!h.Success || h.Groups["body"].Value.Trim().Length == 0)
                        throw new VistaDBException(0, what + " " + name + ": AS and a body are missing");
                    if (function != h.Groups["returns"].Success)
                        throw new VistaDBException(0, what + " " + name + (function ? ": RETURNS is missing" : ": only a function has RETURNS"));
                    VistaDBType returnType = VistaDBType.Unknown;
                    if (function && !h.Groups["returns"].Value.Trim().Equals("TABLE", StringComparison.OrdinalIgnoreCase))
                        returnType = TypeOf(h.Groups["returns"].Value);
                    run("INSERT INTO __vdb_code VALUES (@p0, @p1, @p2, @p3, @p4)", new object[] { name, description, text, (int)returnType, function ? 1 : 0 });
                    int ord = 0;
                    foreach (string p in SplitParameters(h.Groups["params"].Value))
                    {
                        Match pm = Parameter.Match(p);
                        if (!pm.Success)
                            throw new VistaDBException(0, what + " " + name + ": invalid parameter '" + p.Trim() + "'");
                        string defaultValue = pm.Groups["default"].Success ? pm.Groups["default"].Value.Trim() : "";
                        run("INSERT INTO __vdb_code_params VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", new object[] {
                            name, ord++, pm.Groups["name"].Value, (int)TypeOf(pm.Groups["type"].Value), pm.Groups["out"].Success ? 1 : 0, defaultValue });
                    }
                }
                if (tx != null)
                    tx.Commit();
            }
            if (Logging.LogNormal) Logging.Info(Logging.LogCategoryEngine, verb + (function ? " FUNCTION" : " PROCEDURE"), name);
            result = 0;
            return true;
        }

        static VistaDBType TypeOf(string declared)
        {
            int length;
            VistaDBType type = TypeMap.FromDeclared(declared, out length);
            if (type == VistaDBType.Unknown || declared.Trim().Length == 0)
                throw new VistaDBException(0, "Unknown data type: " + declared.Trim());
            return type;
        }

        // The parameter list (in parentheses or not) split at the commas outside parentheses and quotes.
        static List<string> SplitParameters(string text)
        {
            text = text.Trim();
            if (text.StartsWith("(") && text.EndsWith(")"))
                text = text.Substring(1, text.Length - 2);
            var list = new List<string>();
            int depth = 0, start = 0;
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (c == '\'') quoted = !quoted;
                else if (!quoted && c == '(') depth++;
                else if (!quoted && c == ')') depth--;
                else if (!quoted && depth == 0 && c == ',')
                {
                    list.Add(text.Substring(start, i - start));
                    start = i + 1;
                }
            }
            if (text.Substring(start).Trim().Length > 0)
                list.Add(text.Substring(start));
            return list;
        }
    }
}
