using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;

namespace ixroVel.Tests
{
    /// <summary>Runs stubs/quickbooks-server on a free loopback port over a ledger the test writes.</summary>
    internal sealed class StubServer : IDisposable
    {
        private readonly Process _process;
        public readonly string LedgerPath = Path.GetTempFileName();
        public readonly string Url;

        public StubServer(Ledger ledger)
        {
            Write(ledger);
            string dir = Path.GetDirectoryName(typeof(StubServer).Assembly.Location);
            while (!File.Exists(Path.Combine(dir, "stubs/quickbooks-server/server.py")))
                dir = Path.GetDirectoryName(dir);
            _process = Process.Start(new ProcessStartInfo("python3",
                "\"" + Path.Combine(dir, "stubs/quickbooks-server/server.py") + "\" \"" + LedgerPath + "\" --port 0 --quiet")
            { UseShellExecute = false, RedirectStandardOutput = true });
            Url = _process.StandardOutput.ReadLine().Split(' ').Last();
            Environment.SetEnvironmentVariable("IXROVEL_CONNECT_URL", Url);
            Environment.SetEnvironmentVariable("IPP_BASE_URL", Url + "/");
        }

        public void Write(Ledger ledger) => File.WriteAllText(LedgerPath, ledger.ToJson());

        /// <summary>What the browser does on the connect service's sign-in page.</summary>
        public void SignIn(string userKey)
        {
            using (var web = new WebClient())
                web.DownloadString(Url + "/index.php?user_key=" + Uri.EscapeDataString(userKey) + "&licence_key=L-1");
        }

        /// <summary>CreateConnection for the user key; Mono 6.8 starts no browser for a URL, so the
        /// caller signs in with SignIn.</summary>
        public static QuickbooksPlugin Create(string userKey)
        {
            var plugin = new QuickbooksPlugin();
            bool codeRequired;
            try
            {
                plugin.CreateConnection(userKey, "L-1", out codeRequired);
            }
            catch (System.ComponentModel.Win32Exception)
            {
            }
            return plugin;
        }

        /// <summary>A plug-in signed in for the user key and authorized.</summary>
        public QuickbooksPlugin Connect(string userKey = "user-1")
        {
            QuickbooksPlugin plugin = Create(userKey);
            SignIn(userKey);
            if (!plugin.AuthorizeConnection(null))
                throw new InvalidOperationException("not authorized");
            return plugin;
        }

        public void Dispose()
        {
            if (!_process.HasExited)
                _process.Kill();
            _process.Dispose();
            File.Delete(LedgerPath);
        }
    }

    /// <summary>The ledger file the stand-in server computes its replies from.</summary>
    internal sealed class Ledger
    {
        private readonly List<string> _accounts = new List<string>();
        private readonly List<string> _entries = new List<string>();

        public Ledger Account(string id, string name, string classification, string type, string subtype, bool active = true)
        {
            _accounts.Add(string.Format("{{\"id\":\"{0}\",\"name\":\"{1}\",\"classification\":\"{2}\",\"type\":\"{3}\",\"subtype\":\"{4}\",\"active\":{5}}}",
                id, name, classification, type, subtype, active ? "true" : "false"));
            return this;
        }

        public Ledger Entry(string date, string account, double amount)
        {
            _entries.Add(string.Format(CultureInfo.InvariantCulture, "{{\"date\":\"{0}\",\"account\":\"{1}\",\"amount\":{2}}}", date, account, amount));
            return this;
        }

        public string ToJson() => "{\"accounts\":[" + string.Join(",", _accounts) + "],\"entries\":[" + string.Join(",", _entries) + "]}";

        /// <summary>A small company: bank, receivables, equity, sales, services, COGS, rent.</summary>
        public static Ledger Sample() => new Ledger()
            .Account("35", "Checking", "Asset", "Bank", "Checking")
            .Account("84", "Accounts Receivable", "Asset", "Accounts Receivable", "AccountsReceivable")
            .Account("2", "Owner's Equity", "Equity", "Equity", "OwnersEquity")
            .Account("79", "Sales", "Revenue", "Income", "SalesOfProductIncome")
            .Account("1", "Services", "Revenue", "Income", "ServiceFeeIncome")
            .Account("80", "Cost of Goods Sold", "Expense", "Cost of Goods Sold", "SuppliesMaterialsCogs")
            .Account("11", "Rent", "Expense", "Expense", "RentOrLeaseOfBuildings")
            .Entry("2024-01-02", "2", 10000).Entry("2024-01-02", "35", 10000)
            .Entry("2024-01-15", "79", 4000).Entry("2024-01-15", "84", 4000)
            .Entry("2024-01-20", "80", 1500).Entry("2024-01-20", "35", -1500)
            .Entry("2024-01-31", "11", 800).Entry("2024-01-31", "35", -800)
            .Entry("2024-02-10", "1", 1250).Entry("2024-02-10", "35", 1250)
            .Entry("2024-02-12", "84", -4000).Entry("2024-02-12", "35", 4000)
            .Entry("2024-02-28", "11", 800).Entry("2024-02-28", "35", -800);
    }
}
