// Stand-in for the export step's script-library interop (Zendelor.Export.Interop): where the export runtime keeps the state
// that all processes of a project share (global and client variables, signal list, rollback and custom lists, control file).
// Each table is a file below the folder named by ZENDELOR_EXPORT_ROOT (else <temp>/Zendelor.Export); a change locks the file.
using System;
using System.Collections;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;

namespace Zendelor.Export.Interop
{
    internal static class Store
    {
        public static string Root
        {
            get
            {
                string root = Environment.GetEnvironmentVariable("ZENDELOR_EXPORT_ROOT");
                if (string.IsNullOrEmpty(root)) root = Path.Combine(Path.GetTempPath(), "Zendelor.Export");
                Directory.CreateDirectory(root);
                return root;
            }
        }

        private static string FileOf(string table)
        {
            foreach (char c in Path.GetInvalidFileNameChars()) table = table.Replace(c, '_');
            return Path.Combine(Root, table + ".tbl");
        }

        /// <summary>Runs change on the table's contents under the table's file lock and writes them back.</summary>
        public static T Update<T>(string table, Func<Hashtable, T> change, bool write = true)
        {
            string path = FileOf(table);
            for (int attempt = 0; ; attempt++)
            {
                FileStream fs;
                try { fs = new FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None); }
                catch (IOException) { if (attempt > 200) throw; Thread.Sleep(25); continue; }
                using (fs)
                {
                    var bf = new BinaryFormatter();
                    var data = fs.Length > 0 ? (Hashtable)bf.Deserialize(fs) : new Hashtable();
                    T result = change(data);
                    if (write)
                    {
                        fs.SetLength(0);
                        bf.Serialize(fs, data);
                    }
                    return result;
                }
            }
        }

        public static T Read<T>(string table, Func<Hashtable, T> read) { return Update(table, read, false); }

        /// <summary>Compares a stored value with a filter operand by the filter's operator ("=", "<>", ">", "<", ">=", "<=").</summary>
        public static bool Compare(object value, string op, object operand)
        {
            int c;
            if (value == null || operand == null) c = (value == null ? 0 : 1) - (operand == null ? 0 : 1);
            else if (value is string || operand is string) c = string.Compare(Convert.ToString(value), Convert.ToString(operand), StringComparison.OrdinalIgnoreCase);
            else if (value is DateTime || operand is DateTime) c = Convert.ToDateTime(value).CompareTo(Convert.ToDateTime(operand));
            else c = Convert.ToDouble(value).CompareTo(Convert.ToDouble(operand));
            switch ((op ?? "=").Trim())
            {
                case "=": return c == 0;
                case "<>": return c != 0;
                case ">": return c > 0;
                case "<": return c < 0;
                case ">=": return c >= 0;
                case "<=": return c <= 0;
                default: throw new ArgumentException("Unknown filter operator: " + op);
            }
        }
    }
}
