// Stand-in for the embedded database engine's view DDL: CREATE VIEW name [(aliases)]
// [DESCRIPTION @parameter] AS select. SQLite keeps the view; the description goes to the file's
// table __vdb_meta (as "view:<name>"), where GetViews() reads it.
using System;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace VistaDB.Provider
{
    internal static class ViewStatements
    {
        static readonly Regex createView = new Regex(
            @"^\s*CREATE\s+VIEW\s+(?<name>\[(?:[^\]]|\]\])+\]|""[^""]+""|\w+)\s*(?<aliases>\([^)]*\))?\s*" +
            @"(?:DESCRIPTION\s+(?<description>@\w+)\s+)?AS\s+(?<select>.*?)[\s;]*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        // Turns the engine's CREATE VIEW into SQLite's, followed by the write of its description.
        internal static void Apply(SqliteCommand cmd)
        {
            Match m = createView.Match(cmd.CommandText);
            if (!m.Success)
                return;
            // SQLite takes a view whose SELECT names what does not exist: the SELECT is run first.
            string check = "SELECT * FROM (" + m.Groups["select"].Value + ") LIMIT 0;\n";
            using (var meta = new SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE name = '__vdb_meta'", cmd.Connection))
                if (Convert.ToInt32(meta.ExecuteScalar()) == 0)
                {
                    cmd.CommandText = check + "CREATE VIEW " + m.Groups["name"].Value + " " + m.Groups["aliases"].Value + " AS " + m.Groups["select"].Value;
                    return;
                }
            string name = m.Groups["name"].Value;
            if (name.StartsWith("["))
                name = name.Substring(1, name.Length - 2).Replace("]]", "]");
            else if (name.StartsWith("\""))
                name = name.Substring(1, name.Length - 2);
            cmd.Parameters.Add(new SqliteParameter("@__view_key", "view:" + name));
            string description = m.Groups["description"].Success ? m.Groups["description"].Value : "''";
            cmd.CommandText = check + "CREATE VIEW " + m.Groups["name"].Value + " " + m.Groups["aliases"].Value + " AS " + m.Groups["select"].Value
                + ";\nINSERT OR REPLACE INTO __vdb_meta (name, value) VALUES (@__view_key, " + description + ")";
        }
    }
}
