// Stand-in for 1C:Enterprise 7.7, a host program that is not on this machine, in the part of its OLE
// automation server ("V1CEnterprise.Application") that the callers use: catalogs (Справочник.X),
// enumerations, their metadata, the chart of accounts, the operations over the entries (Operation) and the bookkeeping totals (BookkeepingTotals),
// which it computes from the base's entries. An infobase is a folder; the stand-in keeps its data in
// the folder's file 1Cv7.xml (see InfoBase). Like 1C, it takes the base from the /D key of the
// command line, or else from the bases registered under HKCU\Software\1C\1Cv7\7.7\Titles (the first).
// Numbers and flags come back as double, as from the OLE server.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace V1CEnterprise
{
    [ComVisible(true), ProgId("V1CEnterprise.Application")]
    public class Application
    {
        private InfoBase _base;

        /// <summary>The launch mode handed back to Initialize (1C:Enterprise, not the configurator).</summary>
        public object RMTrade { get { return 1d; } }

        public bool Initialize(object rmTrade, string commandLine, string splash)
        {
            string folder = BaseFolder(commandLine ?? "");
            if (folder == null || !File.Exists(Path.Combine(folder, InfoBase.FileName)))
                return false;
            _base = InfoBase.Load(Path.Combine(folder, InfoBase.FileName));
            return true;
        }

        private static string BaseFolder(string commandLine)
        {
            Match m = Regex.Match(commandLine, "/D\\s*(\"([^\"]*)\"|(\\S+))", RegexOptions.IgnoreCase);
            if (m.Success)
                return m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value;
            using (RegistryKey titles = Registry.CurrentUser.OpenSubKey(@"Software\1C\1Cv7\7.7\Titles"))
            {
                string[] names = titles == null ? new string[0] : titles.GetValueNames();
                return names.Length == 0 ? null : names[0];
            }
        }

        private InfoBase Base
        {
            get
            {
                if (_base == null) throw new COMException("1С:Предприятие не инициализировано.");
                return _base;
            }
        }

        public object CreateObject(string kind)
        {
            if (kind == "BookkeepingTotals" || kind == "БухгалтерскиеИтоги")
                return new BookkeepingTotals(Base);
            if (kind == "Operation" || kind == "Операция")
                return new Operation(Base);
            if (kind.StartsWith("Справочник.", StringComparison.Ordinal))
                return new Reference(Base.Catalog(kind.Substring("Справочник.".Length)), null);
            throw new COMException("Неизвестный тип объекта: " + kind);
        }

        /// <summary>Evaluates the expressions the callers use; the stand-in has no 1C language interpreter.</summary>
        public object EvalExpr(string expression)
        {
            switch (expression.Replace(" ", ""))
            {
                case "EndOfCalculatedPeriodBT()": return Base.CalculatedTo;
                case "Date(0)": return InfoBase.EmptyDate;
                case "metadata": return new Metadata(Base);
                default: throw new COMException("Выражение не поддерживается: " + expression);
            }
        }
    }
}
