// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.Reporting - a report run
// writes a text file (its layout, output mode, criteria and the rows it reports on) to the folder
// the setting Sage200.ReportFolder (or SAGE200_REPORT_FOLDER) names, by default "Reports" beside
// the data file. The rows come from the table that the company's ReportLayout table gives for the
// layout, filtered by the criteria mapped there.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Sage.ObjectStore;

namespace Sage.Accounting.Reporting
{
    public enum OutputModeEnum { Printer = 0, Print = 0, Preview = 1, View = 1, Screen = 1, File = 2, ToFile = 2, PDF = 3 }

    public partial class ReportingService
    {
        public Report CreateReport() => new Report();
    }

    public partial class Criterion
    {
        public Criterion() { }
        public string Name { get; set; }
        public object[] Values { get; set; }
        public object Value
        {
            get => Values?.FirstOrDefault();
            set => Values = value == null ? null : new[] { value };
        }
    }

    public partial class Criteria : IEnumerable<Criterion>
    {
        private readonly List<Criterion> _list = new List<Criterion>();

        public Criterion Add()
        {
            var c = new Criterion();
            _list.Add(c);
            return c;
        }

        public void Add(Criterion criterion) => _list.Add(criterion);
        public Criterion this[string name] => _list.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        public Criterion this[int index] => _list[index];
        public int Count => _list.Count;
        public IEnumerator<Criterion> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }

    public partial class Report
    {
        public string FileName { get; set; }
        public OutputModeEnum OutputMode { get; set; }
        public Criteria Criteria { get; set; } = new Criteria();
        public string OutputFileName { get; set; }
        public Sage.Accounting.SOP.ReportData ReportData { get; set; }

        public static string Folder => DataStore.Setting("Sage200.ReportFolder", "SAGE200_REPORT_FOLDER")
            ?? Path.Combine(Path.GetDirectoryName(Path.GetFullPath(DataStore.DataFile)), "Reports");

        /// <summary>Writes the report file and returns its path.</summary>
        public virtual string Run()
        {
            var text = new StringBuilder();
            text.AppendLine("Report: " + FileName);
            text.AppendLine("Output: " + OutputMode);
            text.AppendLine("Company: " + DataStore.Active.Name);
            text.AppendLine("Criteria:");
            foreach (var c in Criteria)
                text.AppendLine("  " + c.Name + " = " + string.Join(", ", (c.Values ?? new object[0]).Select(Format)));
            text.AppendLine("Rows:");
            foreach (var row in Rows())
                text.AppendLine("  " + string.Join("; ", row.Select(kv => kv.Key + "=" + Format(kv.Value))));
            var path = OutputFileName;
            if (string.IsNullOrEmpty(path))
            {
                Directory.CreateDirectory(Folder);
                var safe = string.Concat((FileName ?? "report").Select(ch => Path.GetInvalidFileNameChars().Contains(ch) || ch == '\\' ? '_' : ch));
                path = Path.Combine(Folder, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff", CultureInfo.InvariantCulture) + "-" + safe + ".txt");
            }
            File.WriteAllText(path, text.ToString());
            LastFile = path;
            return path;
        }

        /// <summary>The path of the last report file written in this process.</summary>
        public static string LastFile { get; private set; }

        private IEnumerable<Dictionary<string, object>> Rows()
        {
            var layouts = DataStore.Active.Table("ReportLayout").Rows.Values;
            // A layout is found by its file name; the folder the program names it under ("stock\...") is left aside.
            var name = (FileName ?? "").TrimStart('#').Split('\\', '/').Last();
            var layout = layouts.FirstOrDefault(l => string.Equals(Convert.ToString(l["FileName"]), name, StringComparison.OrdinalIgnoreCase));
            if (layout == null) yield break;
            var map = (Convert.ToString(layout["Criteria"]) ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(p => p.Split('=')).Where(p => p.Length == 2).ToDictionary(p => p[0].Trim(), p => p[1].Trim(), StringComparer.OrdinalIgnoreCase);
            var table = DataStore.Active.Table(Convert.ToString(layout["Table"]));
            foreach (var r in table.Rows)
            {
                var ok = true;
                foreach (var c in Criteria)
                {
                    if (c.Values == null || c.Values.Length == 0 || c.Values.All(v => v == null || v as string == "") || !map.TryGetValue(c.Name ?? "", out var column)) continue;
                    object actual = r.Key;
                    if (column != "#") r.Value.TryGetValue(column, out actual);
                    if (!c.Values.Any(v => ObjectStore.Values.Compare(actual, v) == 0)) { ok = false; break; }
                }
                if (ok) yield return new Dictionary<string, object>(r.Value) { ["#"] = r.Key };
            }
        }

        private static string Format(object v) => v is IFormattable f ? f.ToString(null, CultureInfo.InvariantCulture) : Convert.ToString(v);
    }
}
