// Stand-in for the Sage 200 SDK (not the real SDK): the stand-in's company database. Each company
// is a set of tables (rows of column values) and counters, loaded from the data file that the
// setting Sage200.DataFile (or the environment variable SAGE200_DATA_FILE) names, or, while that
// file does not exist yet, from the demo company that ships in this assembly; every change is
// written back to that file, so a later run sees what an earlier one posted.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Sage.ObjectStore
{
    internal sealed class TableData
    {
        public long NextKey = 1;
        public SortedDictionary<long, Dictionary<string, object>> Rows = new SortedDictionary<long, Dictionary<string, object>>();
    }

    internal sealed class UserData
    {
        public string Name;
        public int Number;
        public string Password;
        public List<string> Features = new List<string>();
    }

    internal sealed class CompanyData
    {
        public string Name;
        public int Number;
        public List<UserData> Users = new List<UserData>();
        public List<int> Modules = new List<int>();
        public Dictionary<string, long> Counters = new Dictionary<string, long>(StringComparer.OrdinalIgnoreCase);
        public Dictionary<string, TableData> Tables = new Dictionary<string, TableData>(StringComparer.OrdinalIgnoreCase);

        public TableData Table(string name)
        {
            if (!Tables.TryGetValue(name, out var t)) Tables[name] = t = new TableData();
            return t;
        }

        public CompanyData Copy()
        {
            var c = (CompanyData)MemberwiseClone();
            c.Counters = new Dictionary<string, long>(Counters, StringComparer.OrdinalIgnoreCase);
            c.Tables = new Dictionary<string, TableData>(StringComparer.OrdinalIgnoreCase);
            foreach (var kv in Tables)
            {
                var t = new TableData { NextKey = kv.Value.NextKey };
                foreach (var r in kv.Value.Rows) t.Rows[r.Key] = new Dictionary<string, object>(r.Value, StringComparer.OrdinalIgnoreCase);
                c.Tables[kv.Key] = t;
            }
            return c;
        }
    }

    internal static class DataStore
    {
        private static readonly object Gate = new object();
        private static List<CompanyData> _companies;
        private static CompanyData _active;
        private static int _depth;
        private static CompanyData _snapshot;

        public static string Setting(string key, string environmentVariable)
        {
            string v = null;
            try { v = ConfigurationManager.AppSettings[key]; } catch (ConfigurationErrorsException) { }
            return string.IsNullOrWhiteSpace(v) ? Environment.GetEnvironmentVariable(environmentVariable) : v;
        }

        public static string DataFile => Setting("Sage200.DataFile", "SAGE200_DATA_FILE")
            ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Sage200StandIn", "company.json");

        public static List<CompanyData> Companies
        {
            get
            {
                lock (Gate)
                {
                    if (_companies == null) Load();
                    return _companies;
                }
            }
        }

        /// <summary>The company the application has made active (the first one until then).</summary>
        public static CompanyData Active
        {
            get => _active ?? Companies.First();
            set => _active = value;
        }

        public static void Reload()
        {
            lock (Gate) { _companies = null; _active = null; }
        }

        private static void Load()
        {
            var file = DataFile;
            string json;
            if (File.Exists(file)) json = File.ReadAllText(file);
            else
            {
                using (var s = typeof(DataStore).Assembly.GetManifestResourceStream("Sage200.DemoCompany.json"))
                using (var r = new StreamReader(s)) json = r.ReadToEnd();
            }
            _companies = Parse(json);
        }

        private static List<CompanyData> Parse(string json)
        {
            var root = JObject.Parse(json);
            var list = new List<CompanyData>();
            foreach (JObject jc in root["Companies"])
            {
                var c = new CompanyData
                {
                    Name = (string)jc["Name"],
                    Number = (int?)jc["Number"] ?? list.Count + 1,
                    Users = jc["Users"]?.ToObject<List<UserData>>() ?? new List<UserData>(),
                    Modules = jc["Modules"]?.ToObject<List<int>>() ?? new List<int>(),
                };
                foreach (var p in (JObject)jc["Counters"] ?? new JObject()) c.Counters[p.Key] = (long)p.Value;
                foreach (var p in (JObject)jc["Tables"] ?? new JObject())
                {
                    var t = c.Table(p.Key);
                    foreach (JObject jr in (JArray)p.Value)
                    {
                        var row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                        foreach (var cell in jr) row[cell.Key] = ((JValue)cell.Value).Value;
                        var key = Convert.ToInt64(row.TryGetValue("#", out var k) ? k : t.NextKey);
                        row.Remove("#");
                        t.Rows[key] = row;
                        t.NextKey = Math.Max(t.NextKey, key + 1);
                    }
                }
                list.Add(c);
            }
            return list;
        }

        /// <summary>Writes every company to the data file (not while a transaction is open).</summary>
        public static void Save()
        {
            lock (Gate)
            {
                if (_depth > 0 || _companies == null) return;
                var root = new JObject();
                var arr = new JArray();
                foreach (var c in _companies)
                {
                    var tables = new JObject();
                    foreach (var t in c.Tables.OrderBy(x => x.Key))
                    {
                        var rows = new JArray();
                        foreach (var r in t.Value.Rows)
                        {
                            var jr = new JObject { ["#"] = r.Key };
                            foreach (var cell in r.Value) jr[cell.Key] = cell.Value == null ? JValue.CreateNull() : new JValue(cell.Value);
                            rows.Add(jr);
                        }
                        tables[t.Key] = rows;
                    }
                    arr.Add(new JObject
                    {
                        ["Name"] = c.Name,
                        ["Number"] = c.Number,
                        ["Users"] = JArray.FromObject(c.Users),
                        ["Modules"] = JArray.FromObject(c.Modules),
                        ["Counters"] = JObject.FromObject(c.Counters),
                        ["Tables"] = tables,
                    });
                }
                root["Companies"] = arr;
                var file = DataFile;
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
                var tmp = file + ".tmp";
                File.WriteAllText(tmp, root.ToString(Formatting.Indented));
                if (File.Exists(file)) File.Delete(file);
                File.Move(tmp, file);
            }
        }

        /// <summary>The next value of a counter (URNs, journal and document numbers).</summary>
        public static long Next(string counter, long first = 1)
        {
            var c = Active;
            c.Counters.TryGetValue(counter, out var last);
            var next = Math.Max(last + 1, first);
            c.Counters[counter] = next;
            return next;
        }

        public static void Begin()
        {
            lock (Gate)
            {
                if (_depth++ == 0) _snapshot = Active.Copy();
            }
        }

        public static void End(bool commit)
        {
            lock (Gate)
            {
                if (_depth == 0) return;
                if (!commit && _snapshot != null)
                {
                    var i = Companies.IndexOf(Active);
                    _companies[i] = _snapshot;
                    _active = _snapshot;
                    _snapshot = null;
                }
                if (--_depth == 0)
                {
                    _snapshot = null;
                    Save();
                }
            }
        }

        public static bool InTransaction => _depth > 0;
    }
}
