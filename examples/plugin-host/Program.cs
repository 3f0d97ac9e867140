// Example host program: loads a plug-in assembly by path, finds its public pelreFen.IPlugin classes,
// connects each, and prints a profit-and-loss and a balance-sheet report over the periods given.
//   mono plugin-host.exe PLUGIN.dll USER_KEY LICENCE_KEY START:END [START:END ...]
// Dates are yyyy-MM-dd. Each START:END is one profit-and-loss period; the balance sheet is taken at
// each END. A verification code, when the plug-in asks for one, is read from the console.
using System;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using pelreFen;

namespace PluginHost
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 4)
            {
                Console.Error.WriteLine("usage: plugin-host PLUGIN.dll USER_KEY LICENCE_KEY START:END [START:END ...]  (dates yyyy-MM-dd)");
                return 2;
            }
            var periods = args.Skip(3).Select(a => a.Split(':').Select(d => DateTime.ParseExact(d, "yyyy-MM-dd", CultureInfo.InvariantCulture)).ToArray()).ToArray();
            // The plug-in's own dependencies are looked up beside it.
            string pluginDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(args[0]));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string path = System.IO.Path.Combine(pluginDir, new AssemblyName(e.Name).Name + ".dll");
                return System.IO.File.Exists(path) ? Assembly.LoadFrom(path) : null;
            };
            Assembly assembly = Assembly.LoadFrom(args[0]);
            var pluginTypes = assembly.GetExportedTypes().Where(t => typeof(IPlugin).IsAssignableFrom(t) && !t.IsAbstract).ToList();
            if (pluginTypes.Count == 0)
            {
                Console.Error.WriteLine("no public IPlugin class in " + args[0]);
                return 1;
            }
            foreach (Type type in pluginTypes)
            {
                var plugin = (IPlugin)Activator.CreateInstance(type);
                Console.WriteLine("plug-in {0}: {1} ({2}), icon {3}", type.FullName, plugin.Name, plugin.EndpointUrl,
                    plugin.Icon == null ? "none" : plugin.Icon.Width + "x" + plugin.Icon.Height);
                bool codeRequired = false;
                string code = null;
                try
                {
                    plugin.CreateConnection(args[1], args[2], out codeRequired);
                }
                catch (System.ComponentModel.Win32Exception ex)
                {
                    // No browser could be started (Mono 6.8 starts none for a URL): the user opens
                    // the sign-in page by hand, and the host goes on to authorize.
                    Console.Error.WriteLine("CreateConnection could not open the browser: " + ex.Message);
                    // The plug-in stopped before it could say whether it wants a code: the user says.
                    Console.Write("Verification code (empty if none): ");
                    code = Console.ReadLine();
                    codeRequired = !string.IsNullOrEmpty(code);
                }
                if (!Authorize(plugin, codeRequired, code))
                {
                    Console.Error.WriteLine("not authorized");
                    return 1;
                }
                int term = periods.Length;
                IFinancialStatementReport pnl = plugin.InitializeProfitAndLossReport(Periodicity.Monthly, periods[0][0], periods[0][1], term);
                for (int i = 1; i < term; i++)
                    plugin.AddProfitAndLossReportData(pnl, periods[i][0], periods[i][1], i + 1);
                Print("Profit and loss", pnl);
                IFinancialStatementReport bal = plugin.InitializeBalanceSheetReport(Periodicity.Monthly, periods[0][1], term);
                for (int i = 1; i < term; i++)
                    plugin.AddBalanceSheetReportData(bal, periods[i][1], i + 1);
                Print("Balance sheet", bal);
                Console.WriteLine("{0} reports", plugin.Reports.Count);
            }
            return 0;
        }

        // Asks for the verification code when the plug-in wants one; otherwise gives the browser
        // sign-in up to 20 seconds to finish.
        private static bool Authorize(IPlugin plugin, bool codeRequired, string code)
        {
            if (codeRequired)
            {
                if (code == null)
                {
                    Console.Write("Verification code: ");
                    code = Console.ReadLine();
                }
                return plugin.AuthorizeConnection(code);
            }
            for (int i = 0; i < 20; i++)
            {
                if (plugin.AuthorizeConnection(null))
                    return true;
                Thread.Sleep(1000);
            }
            return false;
        }

        private static void Print(string title, IFinancialStatementReport report)
        {
            if (report == null)
            {
                Console.WriteLine("{0}: no report", title);
                return;
            }
            Console.WriteLine("{0} ({1}, {2:yyyy-MM-dd} to {3:yyyy-MM-dd}, {4} periods)", title, report.FinancialStatementType, report.StartDate, report.EndDate, report.Term);
            foreach (IFinancialStatementReportRow row in report.Rows)
            {
                Console.WriteLine("  {0} | {1} | {2} | {3} | {4}", row.Identifier, row.Heading, row.AccountType, row.AccountClassType,
                    string.Join(" | ", row.Data.Select(d => d.ToString("0.00", CultureInfo.InvariantCulture))));
            }
        }
    }
}
