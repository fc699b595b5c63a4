// Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine, .ReportSource, .Shared):
// only the members DalreLia calls. A report file is plain text: the first line is the title, optionally
// followed by TAB and a DataView sort expression; each further line is a field:
// <column name> TAB <heading> [TAB <.NET format string>].
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : Component
    {
        internal string Title, Sort;
        internal List<string[]> Fields = new List<string[]>();
        internal DataTable Table;

        public void Load(string filename)
        {
            // Callers write report paths with Windows separators.
            var lines = File.ReadAllLines(filename.Replace('\\', Path.DirectorySeparatorChar)).Where(l => l.Trim().Length > 0).ToArray();
            if (lines.Length == 0) throw new InvalidDataException("The report file " + filename + " is empty.");
            var head = lines[0].Split('\t');
            Title = head[0];
            Sort = head.Length > 1 ? head[1] : "";
            Fields = lines.Skip(1).Select(l => l.Split('\t')).ToList();
        }

        public void SetDataSource(DataTable dataTable) => Table = dataTable;

        // Fails when the data source lacks a field that the report names.
        public void VerifyDatabase()
        {
            var missing = Fields.Select(f => f[0]).Where(f => !Table.Columns.Contains(f)).ToArray();
            if (missing.Length > 0)
                throw new InvalidOperationException("The report '" + Title + "' needs the field(s) " + string.Join(", ", missing) + ", which the table '" + Table.TableName + "' does not have.");
        }
    }

    public class ReportClass : ReportDocument { }
}

namespace CrystalDecisions.Shared
{
    public class ExportOptions { }
    public class RequestContext { }
}

namespace CrystalDecisions.ReportSource
{
    using CrystalDecisions.CrystalReports.Engine;
    using CrystalDecisions.Shared;

    public interface ICachedReport
    {
        bool IsCacheable { get; set; }
        bool ShareDBLogonInfo { get; set; }
        TimeSpan CacheTimeOut { get; set; }
        ReportDocument CreateReport();
        string GetCustomizedCacheKey(RequestContext request);
    }

    public static class CachedReportConstants
    {
        public static readonly TimeSpan DEFAULT_TIMEOUT = TimeSpan.FromHours(6);
    }
}
