using System;
using System.ComponentModel;
using System.Linq;
using pelreFen;
using Xunit;

namespace ixroVel.Tests
{
	/// <summary>Each job runs from the host's side: a XeroPlugin against the stand-in server with a made-up ledger.</summary>
	public class XeroPluginTests
	{
		const string Id = "00000000-0000-0000-0000-000000000";
		const string TravelGroup = "00000000-0000-0000-0000-00000000a001";
		const string CurrentYearEarnings = "abababab-abab-abab-abab-abababababab";

		static string Account(string code, string name, string type, string cls, string extra = "")
		{
			return "{'id':'" + Id + code + "','code':'" + code + "','name':'" + name + "','type':'" + type + "','class':'" + cls + "'" + extra + "}";
		}

		static string Journal(string date, string debit, string credit, double amount)
		{
			return "{'date':'" + date + "','lines':[{'account':'" + debit + "','amount':" + amount + "},{'account':'" + credit + "','amount':" + (-amount) + "}]}";
		}

		/// <summary>
		/// January 2024: sales 1200, purchases 300, advertising 40, travel 100, wages 200 (net profit 560).
		/// February: sales 900, interest 60 (first seen), travel 50 (net profit 910), equipment 2000 on the loan.
		/// </summary>
		static string Ledger(string options = "")
		{
			var accounts = new[]
			{
				Account("090", "Bank", "BANK", "ASSET"),
				Account("610", "Debtors", "CURRENT", "ASSET", ",'systemAccount':'DEBTORS'"),
				Account("710", "Equipment", "FIXED", "ASSET"),
				Account("800", "Creditors", "CURRLIAB", "LIABILITY", ",'systemAccount':'CREDITORS'"),
				Account("900", "Loan", "TERMLIAB", "LIABILITY"),
				Account("960", "Retained Earnings", "EQUITY", "EQUITY", ",'systemAccount':'RETAINEDEARNINGS'"),
				Account("970", "Capital", "EQUITY", "EQUITY"),
				Account("200", "Sales", "REVENUE", "REVENUE"),
				Account("260", "Interest", "OTHERINCOME", "REVENUE"),
				Account("310", "Purchases", "DIRECTCOSTS", "EXPENSE"),
				Account("400", "Advertising", "EXPENSE", "EXPENSE"),
				Account("477", "Wages", "WAGESEXPENSE", "EXPENSE"),
				Account("493", "Travel National", "OVERHEADS", "EXPENSE", ",'group':'" + TravelGroup + "'"),
				Account("494", "Travel International", "OVERHEADS", "EXPENSE", ",'group':'" + TravelGroup + "'"),
			};
			var journals = new[]
			{
				Journal("2023-12-01", "090", "970", 1000), Journal("2023-12-15", "610", "200", 500), Journal("2023-12-20", "090", "900", 2000),
				Journal("2024-01-10", "610", "200", 1200), Journal("2024-01-20", "310", "090", 300), Journal("2024-01-22", "400", "800", 40),
				Journal("2024-01-25", "493", "090", 100), Journal("2024-01-31", "477", "090", 200),
				Journal("2024-02-05", "090", "610", 1200), Journal("2024-02-15", "610", "200", 900), Journal("2024-02-18", "090", "260", 60),
				Journal("2024-02-20", "494", "090", 50), Journal("2024-02-25", "710", "900", 2000),
			};
			return ("{'consumer':{'key':'YOUR_CONSUMER_KEY','secret':'YOUR_CONSUMER_SECRET'}" + options + ",'accounts':[" + string.Join(",", accounts)
				+ "],'groups':{'" + TravelGroup + "':'Travel'},'journals':[" + string.Join(",", journals) + "]}").Replace('\'', '"');
		}

		/// <summary>Gets a request token and opens the browser; Mono 6.8 starts none for a URL and throws.</summary>
		static void CreateConnection(XeroPlugin plugin)
		{
			bool fCodeRequired = false;
			try
			{
				plugin.CreateConnection("user", "licence", out fCodeRequired);
				Assert.True(fCodeRequired);
			}
			catch (Win32Exception)
			{
			}
		}

		static XeroPlugin Connected(XeroServer server)
		{
			var plugin = new XeroPlugin();
			CreateConnection(plugin);
			Assert.True(plugin.AuthorizeConnection(" " + server.VerifierOnAuthorisePage() + " "));
			return plugin;
		}

		static IFinancialStatementReportRow Row(IFinancialStatementReport report, string heading)
		{
			return report.Rows.Single(r => r.Heading == heading);
		}

		static readonly DateTime Jan1 = new DateTime(2024, 1, 1), Jan31 = new DateTime(2024, 1, 31), Feb1 = new DateTime(2024, 2, 1), Feb29 = new DateTime(2024, 2, 29);

		[Fact]
		public void NameEndpointAndIcon()
		{
			var plugin = new XeroPlugin();
			Assert.Equal("Xero", plugin.Name);
			Assert.Equal("https://www.xero.com/", plugin.EndpointUrl);
			Assert.Equal(36, plugin.Icon.Width);
		}

		[Fact]
		public void AuthorizeConnectionRefusesAWrongCodeAndKeepsTheSessionForAnother()
		{
			using (var server = new XeroServer(Ledger()))
			{
				Assert.False(new XeroPlugin().AuthorizeConnection("123456"));
				var plugin = new XeroPlugin();
				CreateConnection(plugin);
				var code = server.VerifierOnAuthorisePage();
				Assert.False(plugin.AuthorizeConnection(code + "9"));
				Assert.Null(plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 2));
				Assert.True(plugin.AuthorizeConnection(code));
				Assert.NotNull(plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 2));
			}
		}

		[Fact]
		public void InitializeProfitAndLossReport()
		{
			using (var server = new XeroServer(Ledger()))
			{
				var plugin = Connected(server);
				var report = plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 3);
				Assert.Same(report, plugin.Reports.Single());
				Assert.Equal(FinancialStatement.Income, report.FinancialStatementType);
				Assert.True(report.ContainsRow(Id + "200"));
				var sales = report.GetRow(Id + "200");
				Assert.Equal(new double[] { 1200, 0, 0 }, sales.Data);
				Assert.Equal(AccountType.IncomeStatementRevenue, sales.AccountType);
				Assert.Equal(AccountClass.Revenue, sales.AccountClassType);
				Assert.Equal(900, Row(report, "Gross Profit").Data[0]);
				Assert.False(report.ContainsRow(Id + "260"));
				var net = Row(report, "Net Profit");
				Assert.Equal(560, net.Data[0]);
				Assert.Equal(AccountType.IncomeStatementNetProfitAfterTax, net.AccountType);
				Assert.Equal(AccountType.NoneOrOther, Row(report, "Total Income").AccountType);
				var travel = report.GetRow(TravelGroup);
				Assert.True(travel.IsGroupedAccountsRow);
				Assert.Equal(100, travel.Data[0]);
				Assert.Equal(AccountType.IncomeStatementOperatingExpenditure, travel.AccountType);
				Assert.Equal(AccountClass.Expense, travel.AccountClassType);
			}
		}

		[Fact]
		public void AddProfitAndLossReportDataFillsThePeriodAndAddsNewAccounts()
		{
			using (var server = new XeroServer(Ledger()))
			{
				var plugin = Connected(server);
				var report = plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 3);
				Assert.True(plugin.AddProfitAndLossReportData(report, Feb1, Feb29, 2));
				Assert.Equal(new double[] { 1200, 900, 0 }, report.GetRow(Id + "200").Data);
				Assert.Equal(new double[] { 300, 0, 0 }, report.GetRow(Id + "310").Data);
				Assert.Equal(new double[] { 560, 910, 0 }, Row(report, "Net Profit").Data);
				var interest = report.GetRow(Id + "260");
				Assert.Equal(new double[] { 0, 60, 0 }, interest.Data);
				Assert.Equal(AccountType.IncomeStatementOtherRevenue, interest.AccountType);
				Assert.False(plugin.AddProfitAndLossReportData(report, Feb1, Feb29, 0));
			}
		}

		[Fact]
		public void InitializeBalanceSheetReport()
		{
			using (var server = new XeroServer(Ledger()))
			{
				var plugin = Connected(server);
				var report = plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 2);
				Assert.Equal(FinancialStatement.BalanceSheet, report.FinancialStatementType);
				Assert.Equal(Jan31, report.StartDate);
				Assert.Equal(new double[] { 2400, 0 }, report.GetRow(Id + "090").Data);
				Assert.Equal(AccountType.BalanceSheetCashClosingBalance, report.GetRow(Id + "090").AccountType);
				Assert.Equal(AccountType.BalanceSheetTradeDebtors, report.GetRow(Id + "610").AccountType);
				Assert.Equal(AccountType.BalanceSheetTradeCreditors, report.GetRow(Id + "800").AccountType);
				Assert.Equal(500, report.GetRow(Id + "960").Data[0]);
				var total = Row(report, "Total Equity");
				Assert.Equal(2060, total.Data[0]);
				Assert.Equal(AccountType.BalanceSheetTotalEquity, total.AccountType);
				var bank = report.GetRow(Id + "090");
				Assert.Equal(AccountClass.Asset, bank.AccountClassType);
				Assert.Equal(AccountSubClass.CurrentAsset, bank.AccountSubClassType);
				var loan = report.GetRow(Id + "900");
				Assert.Equal(AccountSubClass.NonCurrentLiability, loan.AccountSubClassType);
				Assert.Equal(AccountType.BalanceSheetOtherNonCurrentLiabilities, loan.AccountType);
				Assert.Equal(AccountSubClass.Equity, report.GetRow(Id + "970").AccountSubClassType);
				var earnings = report.GetRow(CurrentYearEarnings);
				Assert.Equal("Current Year Earnings", earnings.Heading);
				Assert.Equal(560, earnings.Data[0]);
				Assert.Equal(AccountType.BalanceSheetCurrentYearEarnings, earnings.AccountType);
				Assert.Equal(AccountClass.Equity, earnings.AccountClassType);
			}
		}

		[Fact]
		public void AddBalanceSheetReportDataFillsThePeriodAndAddsNewAccounts()
		{
			using (var server = new XeroServer(Ledger()))
			{
				var plugin = Connected(server);
				var report = plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 2);
				Assert.True(plugin.AddBalanceSheetReportData(report, Feb29, 2));
				Assert.Equal(new double[] { 2400, 3610 }, report.GetRow(Id + "090").Data);
				Assert.Equal(new double[] { 2000, 4000 }, report.GetRow(Id + "900").Data);
				Assert.Equal(new double[] { 560, 1470 }, report.GetRow(CurrentYearEarnings).Data);
				Assert.Equal(new double[] { 2060, 2970 }, Row(report, "Total Equity").Data);
				var equipment = report.GetRow(Id + "710");
				Assert.Equal(new double[] { 0, 2000 }, equipment.Data);
				Assert.Equal(AccountType.BalanceSheetBookAssets, equipment.AccountType);
			}
		}

		[Fact]
		public void ClearReportsKeepsTheConnectionAndResetDropsIt()
		{
			using (var server = new XeroServer(Ledger()))
			{
				var plugin = Connected(server);
				plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1);
				plugin.ClearReports();
				Assert.Empty(plugin.Reports);
				Assert.NotNull(plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1));
				plugin.Reset();
				Assert.Empty(plugin.Reports);
				Assert.Null(plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1));
			}
		}

		[Fact]
		public void ApiErrorBecomesPluginApiException()
		{
			using (var server = new XeroServer(Ledger().Replace("2024-01-10", "2024-13-10")))
			{
				var ex = Assert.Throws<PluginApiException>(() => Connected(server).InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 1));
				Assert.IsType<XeroApi.Model.ApiException>(ex.InnerException);
			}
		}

		/// <summary>The plug-in tries 30 times, 2 s apart: this test takes about a minute.</summary>
		[Fact]
		public void ServerErrorsAreRetriedAndEndInPluginApiResponseException()
		{
			using (var server = new XeroServer(Ledger(",'failReports':true")))
			{
				var plugin = Connected(server);
				var started = DateTime.UtcNow;
				var ex = Assert.Throws<PluginApiResponseException>(() => plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1));
				Assert.IsType<XeroApi.Exceptions.ApiResponseException>(ex.InnerException);
				Assert.True(DateTime.UtcNow - started > TimeSpan.FromSeconds(50));
				Assert.Empty(plugin.Reports);
			}
		}
	}
}
