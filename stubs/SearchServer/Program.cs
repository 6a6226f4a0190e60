// Stand-in for the search server's CGI interface that Service (the processing service) calls
// over HTTP: get_params.pl, login.pl, client.pl, the search POST to the action string handed out by
// client.pl?create_task_id, ms-geterror.exe and export_dat_2.pl, in the formats the service parses.
// It is no real scoring engine: queries and masses are read from the uploaded peak list, matched
// against the tryptic peptides of a small built-in protein list, and the hits and scores are
// computed from those matches.
//
// Usage: mono SearchServer.exe <port> [user password]
//   Listens on http://127.0.0.1:<port>/ (any path prefix, e.g. /cgi/). With a user and password,
//   security is on and login.pl only accepts that pair; without them security is off.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace SearchServer
{
    class SearchTask
    {
        public int Id;
        public string State = "id_assigned";   // id_assigned, queued, running, complete, error
        public int ErrorCode;
        public int Nice;
        public bool CacheCreated;
        public string ResultFile;
        public Dictionary<string, string> Params = new Dictionary<string, string>();
        public List<Query> Queries = new List<Query>();
        public List<ProteinHit> Hits = new List<ProteinHit>();
        public double SigScoreProt;
    }

    class Query
    {
        public string Title = "";
        public double Mz;
        public int Charge;
        public List<double> Peaks = new List<double>();
        public int Score;          // best ion score
        public int Threshold = -1; // identity threshold, -1 when no candidate peptide
        public string Peptide;
    }

    class ProteinHit
    {
        public string Accession, Description;
        public double Mass;
        public int Score;
        public List<string> Peptides = new List<string>();
    }

    static class Program
    {
        const double Proton = 1.007276, Water = 18.010565;
        static readonly Dictionary<char, double> Residue = new Dictionary<char, double> {
            {'G',57.02146},{'A',71.03711},{'S',87.03203},{'P',97.05276},{'V',99.06841},{'T',101.04768},
            {'C',103.00919},{'L',113.08406},{'I',113.08406},{'N',114.04293},{'D',115.02694},{'Q',128.05858},
            {'K',128.09496},{'E',129.04259},{'M',131.04049},{'H',137.05891},{'F',147.06841},{'R',156.10111},
            {'Y',163.06333},{'W',186.07931}};
        // the stand-in's sequence database: accession, description, sequence
        static readonly string[][] Proteins = {
            new[]{"SI_ALBU","Serum albumin stand-in","MKWVTFISLLLLFSSAYSRGVFRRDTHKSEIAHRFKDLGEEHFKGLVLIAFSQYLQQCPFDEHVKLVNELTEFAKTCVADESHAGCEKSLHTLFGDELCKVASLRETYGDMADCCEKQEPERNECFLSHKDDSPDLPKLKPDPNTLCDEFKADEKKFWGKYLYEIARRHPYFYAPELLYYANKYNGVFQECCQAEDKGACLLPKIETMREK"},
            new[]{"SI_LYSC","Lysozyme C stand-in","KVFGRCELAAAMKRHGLDNYRGYSLGNWVCAAKFESNFNTQATNRNTDGSTDYGILQINSRWWCNDGRTPGSRNLCNIPCSALLSSDITASVNCAKKIVSDGNGMNAWVAWRNRCKGTDVQAWIRGCRL"},
            new[]{"SI_MYG","Myoglobin stand-in","GLSDGEWQQVLNVWGKVEADIAGHGQEVLIRLFTGHPETLEKFDKFKHLKTEAEMKASEDLKKHGTVVLTALGGILKKKGHHEAELKPLAQSHATKHKIPIKYLEFISDAIIHVLHSRHPGDFGADAQGAMNKALELFRKDIAAKYKELGYQG"}};

        static readonly Dictionary<int, string> ErrorText = new Dictionary<int, string> {
            {30, "No FILE part in the search form: nothing to search"},
            {31, "The peak list could not be read: a line is neither a keyword, a peak nor a mass"},
            {32, "The peak list holds no queries"},
            {33, "Repeat search names a result file this server does not hold"}};

        static string user, password;
        static readonly HashSet<string> sessions = new HashSet<string>();
        static readonly Dictionary<int, SearchTask> tasks = new Dictionary<int, SearchTask>();
        static readonly Dictionary<string, SearchTask> byFile = new Dictionary<string, SearchTask>();
        static int nextTask = 1;
        static readonly Random rnd = new Random();
        const string ActionString = "nph-search.pl";

        static int Main(string[] args)
        {
            if (args.Length < 1) { Console.Error.WriteLine("usage: SearchServer.exe <port> [user password]"); return 2; }
            if (args.Length >= 3) { user = args[1]; password = args[2]; }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + int.Parse(args[0]) + "/");
            listener.Start();
            Console.WriteLine("search server stand-in on http://127.0.0.1:" + args[0] + "/cgi/ (security " + (user == null ? "off" : "on") + ")");
            while (true)
            {
                var ctx = listener.GetContext();
                try { Handle(ctx); }
                catch (Exception ex) { Console.WriteLine("error: " + ex); try { ctx.Response.Abort(); } catch { } }
            }
        }

        static void Handle(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            string script = req.Url.AbsolutePath.Substring(req.Url.AbsolutePath.LastIndexOf('/') + 1);
            string query = req.Url.Query.TrimStart('?');
            var q = ParseQuery(query);
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " " + req.HttpMethod + " " + script + "?" + query);
            string body;
            lock (tasks)
            {
                switch (script)
                {
                    case "get_params.pl": body = GetParams(q); break;
                    case "login.pl": body = Login(q); break;
                    case "client.pl": body = Client(q, query); break;
                    case "ms-geterror.exe": body = GeterrorText(query); break;
                    case "export_dat_2.pl": body = Export(q); break;
                    case ActionString: body = Search(req, query); break;
                    default: Reply(ctx, 404, "not found"); return;
                }
            }
            Reply(ctx, 200, body);
        }

        static void Reply(HttpListenerContext ctx, int status, string body)
        {
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/plain";
            if (ctx.Request.HttpMethod == "HEAD") { ctx.Response.Close(); return; }
            var bytes = Encoding.GetEncoding(1252).GetBytes(body);
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        static Dictionary<string, string> ParseQuery(string query)
        {
            var d = new Dictionary<string, string>();
            foreach (var pair in query.Split('&'))
            {
                if (pair == "") continue;
                int i = pair.IndexOf('=');
                string k = i < 0 ? pair : pair.Substring(0, i);
                d[Uri.UnescapeDataString(k)] = i < 0 ? "" : Uri.UnescapeDataString(pair.Substring(i + 1).Replace('+', ' '));
            }
            return d;
        }

        static bool Security { get { return user != null; } }
        static bool LoggedIn(Dictionary<string, string> q)
        {
            string s;
            return !Security || (q.TryGetValue("sessionID", out s) && sessions.Contains(s));
        }

        static string NewSession()
        {
            string s = DateTime.Now.ToString("yyyyMMddHHmmss") + "_" + rnd.Next(100000, 999999);
            sessions.Add(s);
            return s;
        }

        static string LoginReply(int error, string text, string session)
        {
            return "error=" + error + "\nerrorstring=" + text + "\nsessionID=" + session + "\n";
        }

        static string Login(Dictionary<string, string> q)
        {
            string action, s;
            q.TryGetValue("action", out action);
            q.TryGetValue("sessionID", out s);
            switch (action)
            {
                case "issecuritydisabled":
                    return Security ? LoginReply(-1, "Security is enabled", "") : LoginReply(0, "", "all_secdisabledsession");
                case "login":
                    string u, p;
                    q.TryGetValue("username", out u); q.TryGetValue("password", out p);
                    if (string.IsNullOrEmpty(u)) return LoginReply(-5, "No user name supplied", "");
                    if (!Security || (u == user && p == password)) return LoginReply(0, "", NewSession());
                    return LoginReply(-1, "Incorrect user name or password", "");
                case "webauthentication":
                    return LoginReply(-2, "Web server authentication is not in use", "");
                case "guestlogin":
                    return LoginReply(-3, "The guest account is disabled", "");
                case "logout":
                    if (s != null) sessions.Remove(s);
                    return LoginReply(0, "", "");
                case "ispermitted":
                    string t;
                    q.TryGetValue("sectask", out t);
                    if (!LoggedIn(q)) return LoginReply(-6, "Session is not valid", "");
                    // the daemon client task (19) and the upload of quantitation XML (27)
                    return (t == "19" || t == "27") ? LoginReply(0, "", s ?? "") + "permitted=1\n" : LoginReply(-7, "Not permitted", s ?? "") + "permitted=0\n";
                default:
                    return LoginReply(-8, "Unknown action", "");
            }
        }

        static string GetParams(Dictionary<string, string> q)
        {
            string show;
            q.TryGetValue("Show", out show);
            if (show == "MS_STATUSXML")
                return "<?xml version=\"1.0\"?>\n<msst:status xmlns:msst=\"urn:search-server-standin\">\n<msst:errorcode>0</msst:errorcode>\n" +
                       "<msst:searches>" + tasks.Count + "</msst:searches>\n<msst:running>" + tasks.Values.Count(t => t.State == "running" || t.State == "queued") + "</msst:running>\n</msst:status>\n";
            if (show == "MS_USERS")
            {
                if (!Security || !LoggedIn(q)) return "";
                return "\"" + user + "\",\"1\",\"1\",\"" + user + "\",\"" + user + "@localhost\"\n";
            }
            return "";
        }

        static string GeterrorText(string query)
        {
            int n; string t;
            int.TryParse(query, out n);
            return ErrorText.TryGetValue(n, out t) ? t : "Unknown error " + query;
        }

        static string Client(Dictionary<string, string> q, string query)
        {
            if (q.ContainsKey("version")) return "Version 2.5.0\n";
            if (!LoggedIn(q)) return "problem=Session is not valid, please log in\n";
            if (q.ContainsKey("create_task_id"))
            {
                var t = new SearchTask { Id = nextTask++ };
                tasks[t.Id] = t;
                return "taskid=" + t.Id + "\nactionstring=" + ActionString + "\n";
            }
            string id; int n; SearchTask task = null;
            if (q.TryGetValue("task_id", out id) && int.TryParse(id, out n)) tasks.TryGetValue(n, out task);
            if (task == null) return q.ContainsKey("status") ? "unknown_id\n" : "problem=Unknown task id\n";
            if (q.ContainsKey("status"))
            {
                // each poll moves an accepted search one step on: queued, running, complete
                if (task.State == "error") return "error=" + task.ErrorCode + "\n";
                string now = task.State;
                if (task.State == "queued") task.State = "running";
                else if (task.State == "running") task.State = "complete";
                return now + "\n";
            }
            if (q.ContainsKey("nice_job")) { int.TryParse(q.ContainsKey("nice_value") ? q["nice_value"] : "0", out task.Nice); return "ok\n"; }
            if (q.ContainsKey("create_results_cache")) { if (task.State != "complete") return "problem=Search not complete\n"; task.CacheCreated = true; return "request-accepted\n"; }
            if (q.ContainsKey("results_cache_status")) return task.CacheCreated ? "ready\n" : "not-started\n";
            if (q.ContainsKey("user_params")) return string.Join("\n", task.Params.Select(p => p.Key + "=" + p.Value)) + "\n";
            if (q.ContainsKey("results_header")) return Results(task, false);
            if (q.ContainsKey("results")) return Results(task, true);
            return "problem=Unknown request\n";
        }

        // The multipart search form posted to <actionstring>?1+--taskID+<id>[+--sessionID+<s>]
        static string Search(HttpListenerRequest req, string query)
        {
            var args = Uri.UnescapeDataString(query).Split('+', ' ');
            int id = 0; string session = null;
            for (int i = 0; i + 1 < args.Length; i++)
            {
                if (args[i] == "--taskID") int.TryParse(args[i + 1], out id);
                if (args[i] == "--sessionID") session = args[i + 1];
            }
            SearchTask task;
            if (!tasks.TryGetValue(id, out task)) return "problem=Unknown task id\n";
            if (Security && (session == null || !sessions.Contains(session))) { Fail(task, 0); return "problem=Session is not valid\n"; }
            string text;
            using (var r = new StreamReader(req.InputStream, Encoding.UTF8)) text = r.ReadToEnd();
            string ct = req.ContentType ?? "";
            int b = ct.IndexOf("boundary=");
            var parts = b < 0 ? new List<KeyValuePair<string, string>>() : ParseMultipart(text, ct.Substring(b + 9).Trim());
            Console.WriteLine("  search " + id + ": " + parts.Count + " form parts");
            string file = null;
            var intermediate = new List<string>();
            foreach (var p in parts)
            {
                if (p.Key == "FILE") file = p.Value;
                else if (p.Key == "QUE") intermediate.Add(p.Value);
                else if (p.Key == "INTERMEDIATE") task.Params["INTERMEDIATE"] = p.Value.Trim();
                else task.Params[p.Key] = p.Value;
            }
            if (task.Params.ContainsKey("INTERMEDIATE"))
            {
                // repeat search: the queries of an earlier result whose titles are listed again
                SearchTask prev;
                if (!byFile.TryGetValue(task.Params["INTERMEDIATE"], out prev)) return Fail(task, 33);
                var titles = new HashSet<string>(intermediate.Skip(1).Select(s => s.Trim()));
                task.Queries = prev.Queries.Where(qq => titles.Contains(qq.Title)).Select(qq => new Query { Title = qq.Title, Mz = qq.Mz, Charge = qq.Charge, Peaks = qq.Peaks }).ToList();
                foreach (var kv in prev.Params) if (!task.Params.ContainsKey(kv.Key)) task.Params[kv.Key] = kv.Value;
            }
            else
            {
                if (string.IsNullOrWhiteSpace(file)) return Fail(task, 30);
                int err = ReadPeakList(file, Param(task, "SEARCH", "MIS").ToUpperInvariant() == "PMF", task.Queries);
                if (err != 0) return Fail(task, err);
            }
            if (task.Queries.Count == 0) return Fail(task, 32);
            Score(task);
            task.ResultFile = "../data/" + DateTime.Now.ToString("yyyyMMdd") + "/F" + task.Id.ToString("D6") + ".dat";
            byFile[task.ResultFile] = task;
            task.State = "queued";
            Console.WriteLine("  search " + id + ": " + task.Queries.Count + " queries, " + task.Hits.Count + " hits");
            return "queued\n";
        }

        static string Fail(SearchTask task, int code)
        {
            task.State = "error"; task.ErrorCode = code;
            Console.WriteLine("  search " + task.Id + ": error " + code);
            return "error=" + code + "\n";
        }

        static string Param(SearchTask t, string key, string dflt)
        {
            string v;
            return t.Params.TryGetValue(key, out v) && v.Trim() != "" ? v.Trim() : dflt;
        }

        static List<KeyValuePair<string, string>> ParseMultipart(string text, string boundary)
        {
            var result = new List<KeyValuePair<string, string>>();
            string delim = "--" + boundary;
            string name = null; bool inHeader = false; var content = new List<string>();
            foreach (var raw in text.Split('\n'))
            {
                string line = raw.TrimEnd('\r');
                if (line == delim || line == delim + "--")
                {
                    if (name != null) result.Add(new KeyValuePair<string, string>(name, string.Join("\n", content)));
                    name = null; content.Clear(); inHeader = line == delim;
                    continue;
                }
                if (inHeader)
                {
                    if (line == "") { inHeader = false; continue; }
                    int i = line.IndexOf("name=\"");
                    if (line.StartsWith("Content-Disposition", StringComparison.OrdinalIgnoreCase) && i >= 0)
                        name = line.Substring(i + 6, line.IndexOf('"', i + 6) - i - 6);
                }
                else if (name != null) content.Add(line);
            }
            if (name != null) result.Add(new KeyValuePair<string, string>(name, string.Join("\n", content)));
            return result;
        }

        static bool Numbers(string line, out double[] values)
        {
            var f = line.Split(new[] { ' ', '\t', ',' }, StringSplitOptions.RemoveEmptyEntries);
            values = new double[f.Length];
            for (int i = 0; i < f.Length; i++)
                if (!double.TryParse(f[i].TrimEnd('+'), NumberStyles.Float, CultureInfo.InvariantCulture, out values[i])) return false;
            return f.Length > 0;
        }

        // MGF (BEGIN IONS blocks), DTA/PKL (a precursor line then peaks) or, for PMF, a mass per line.
        static int ReadPeakList(string text, bool pmf, List<Query> queries)
        {
            Query cur = null, pmfQuery = null; bool mgf = false; int n = 0;
            foreach (var raw in text.Split('\n'))
            {
                string line = raw.Trim().TrimStart('\uFEFF');
                double[] v;
                if (line == "" || line.StartsWith("#")) { if (!mgf) cur = null; continue; }
                if (line.StartsWith("FORMAT=") || line.StartsWith("COM=")) continue;
                if (line == "BEGIN IONS") { mgf = true; cur = new Query(); queries.Add(cur); continue; }
                if (line == "END IONS") { cur = null; continue; }
                int eq = line.IndexOf('=');
                if (eq > 0 && char.IsLetter(line[0]))
                {
                    string key = line.Substring(0, eq).ToUpperInvariant(), val = line.Substring(eq + 1);
                    if (cur == null) continue;   // global MGF parameters
                    if (key == "TITLE") cur.Title = val;
                    else if (key == "PEPMASS" && Numbers(val, out v)) cur.Mz = v[0];
                    else if (key == "CHARGE") int.TryParse(val.Trim().TrimEnd('+', '-'), out cur.Charge);
                    continue;
                }
                if (!Numbers(line, out v)) return 31;
                if (pmf && !mgf)
                {
                    if (pmfQuery == null) { pmfQuery = new Query { Title = "PMF" }; queries.Add(pmfQuery); }
                    pmfQuery.Peaks.Add(v[0]);
                }
                else if (cur == null && !mgf)
                {
                    // DTA: MH+ charge; PKL: m/z intensity charge
                    cur = new Query();
                    if (v.Length == 2) { cur.Charge = (int)v[1]; cur.Mz = (v[0] + (cur.Charge - 1) * Proton) / Math.Max(cur.Charge, 1); }
                    else if (v.Length >= 3) { cur.Mz = v[0]; cur.Charge = (int)v[2]; }
                    else return 31;
                    queries.Add(cur);
                }
                else if (cur != null) cur.Peaks.Add(v[0]);
                else return 31;
            }
            foreach (var qq in queries) if (qq.Title == "") qq.Title = "Query " + (++n);
            return 0;
        }

        static List<string> Digest(string seq)
        {
            var peps = new List<string>(); int start = 0;
            for (int i = 0; i < seq.Length; i++)
                if ((seq[i] == 'K' || seq[i] == 'R') && (i + 1 == seq.Length || seq[i + 1] != 'P') || i + 1 == seq.Length)
                { if (i + 1 - start >= 4) peps.Add(seq.Substring(start, i + 1 - start)); start = i + 1; }
            return peps;
        }

        static double Mr(string pep) { return pep.Sum(c => Residue[c]) + Water; }

        static bool Within(double a, double b, double tol, string unit)
        {
            return Math.Abs(a - b) <= (unit == "ppm" ? b * tol / 1e6 : unit == "mmu" ? tol / 1000 : tol);
        }

        static double ParseD(string s, double d)
        {
            double v;
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out v) ? v : d;
        }

        static void Score(SearchTask t)
        {
            double tol = ParseD(Param(t, "TOL", "1"), 1), itol = ParseD(Param(t, "ITOL", "0.6"), 0.6);
            string tolu = Param(t, "TOLU", "Da"), itolu = Param(t, "ITOLU", "Da");
            bool pmf = Param(t, "SEARCH", "MIS").ToUpperInvariant() == "PMF";
            var db = Proteins.Select(p => new { Acc = p[0], Desc = p[1], Seq = p[2], Peps = Digest(p[2]) }).ToList();
            int dbPeptides = db.Sum(p => p.Peps.Count);
            t.SigScoreProt = Math.Round(10 * Math.Log10(dbPeptides / 0.05), 2);
            var hits = db.Select(p => new ProteinHit { Accession = p.Acc, Description = p.Desc, Mass = Mr(p.Seq) }).ToList();
            foreach (var qq in t.Queries)
            {
                if (pmf)
                {
                    // peptide mass fingerprint: each listed MH+ that fits a tryptic peptide scores 10
                    for (int i = 0; i < db.Count; i++)
                        foreach (var pep in db[i].Peps)
                            if (qq.Peaks.Any(m => Within(m - Proton, Mr(pep), tol, tolu))) { hits[i].Score += 10; hits[i].Peptides.Add(pep); }
                    qq.Score = hits.Max(h => h.Score);
                    continue;
                }
                var charges = qq.Charge > 0 ? new[] { qq.Charge } : new[] { 1, 2, 3 };
                int candidates = 0;
                foreach (int z in charges)
                {
                    double mr = (qq.Mz - Proton) * z;
                    for (int i = 0; i < db.Count; i++)
                        foreach (var pep in db[i].Peps)
                        {
                            if (!Within(mr, Mr(pep), tol, tolu)) continue;
                            candidates++;
                            // singly charged b and y ions matched by the query's peaks, 5 points each
                            int matched = 0; double b = Proton, y = Water + Proton;
                            var ions = new List<double>();
                            for (int k = 0; k < pep.Length - 1; k++) { b += Residue[pep[k]]; y += Residue[pep[pep.Length - 1 - k]]; ions.Add(b); ions.Add(y); }
                            foreach (var ion in ions) if (qq.Peaks.Any(m => Within(m, ion, itol, itolu))) matched++;
                            int score = 5 * matched;
                            if (score > qq.Score) { qq.Score = score; qq.Peptide = pep; hits[i].Peptides.Add(pep); }
                        }
                }
                if (candidates > 0) qq.Threshold = (int)Math.Round(10 * Math.Log10(candidates * 20.0));
                foreach (var h in hits) if (qq.Peptide != null && h.Peptides.Contains(qq.Peptide)) h.Score += qq.Score;
            }
            t.Hits = hits.Where(h => h.Score > 0).OrderByDescending(h => h.Score).ToList();
        }

        static string Results(SearchTask t, bool full)
        {
            if (t.State == "error") return "problem=Search failed with error " + t.ErrorCode + "\n";
            if (t.State != "complete") return "problem=Search not complete\n";
            bool mis = Param(t, "SEARCH", "MIS").ToUpperInvariant() != "PMF";
            var sb = new StringBuilder();
            sb.Append("file=" + t.ResultFile + "\n");
            sb.Append("release=" + Param(t, "DB", "standin") + "_standin.fasta\n");
            sb.Append("queries=" + t.Queries.Count + "\n");
            sb.Append("num_hits=" + t.Hits.Count + "\n");
            if (t.Hits.Count > 0)
            {
                var h = t.Hits[0];
                sb.Append("h1=" + h.Accession + "," + h.Score + ",0," + h.Mass.ToString("0.00", CultureInfo.InvariantCulture) + "\n");
                sb.Append("h1_text=" + h.Description + "\n");
            }
            sb.Append("sigscoreprot=" + t.SigScoreProt.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append("resultsperlscript=../cgi/master_results.pl\n");
            if (full)
                for (int i = 0; i < t.Queries.Count; i++)
                {
                    var qq = t.Queries[i];
                    sb.Append("ionquery" + (i + 1) + "=" + qq.Title + "\n");
                    sb.Append("qscore" + (i + 1) + "=" + qq.Score + "\n");
                    sb.Append("qthreshold" + (i + 1) + "=" + qq.Threshold + "\n");
                }
            sb.Append("selectpeptides=" + (mis ? 1 : 0) + "\n");
            return sb.ToString();
        }

        // export_dat_2.pl?file=F&...: a MIME document whose second part is the exported file
        static string Export(Dictionary<string, string> q)
        {
            string file; SearchTask t;
            if (!LoggedIn(q)) return "problem=Session is not valid\n";
            if (!q.TryGetValue("file", out file) || !byFile.TryGetValue(file, out t)) return "problem=Unknown result file\n";
            string fmt = q.ContainsKey("export_format") ? q["export_format"] : "CSV";
            string b = "--standin_export_boundary";
            var sb = new StringBuilder();
            sb.Append(b + "\nContent-Type: text/plain\n\nExport of " + file + "\n");
            sb.Append(b + "\nContent-Disposition: attachment; filename=" + Path.GetFileNameWithoutExtension(file) + "." + fmt.ToLowerInvariant() + "\n\n");
            sb.Append("query,title,score,threshold,peptide\n");
            for (int i = 0; i < t.Queries.Count; i++)
                sb.Append((i + 1) + "," + t.Queries[i].Title + "," + t.Queries[i].Score + "," + t.Queries[i].Threshold + "," + t.Queries[i].Peptide + "\n");
            foreach (var h in t.Hits) sb.Append("protein," + h.Accession + "," + h.Score + ",," + string.Join(" ", h.Peptides.Distinct()) + "\n");
            sb.Append(b + "--\n");
            return sb.ToString();
        }
    }
}
