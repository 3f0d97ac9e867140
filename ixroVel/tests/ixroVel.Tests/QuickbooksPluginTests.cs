using System;
using System.Linq;
using pelreFen;
using Xunit;

namespace ixroVel.Tests
{
    public class QuickbooksPluginTests
    {
        private static readonly DateTime Jan1 = new DateTime(2024, 1, 1), Jan31 = new DateTime(2024, 1, 31);
        private static readonly DateTime Feb1 = new DateTime(2024, 2, 1), Feb29 = new DateTime(2024, 2, 29);

        private static string Heading(string heading) => "NonAccountRow|!@#$%^&*()|" + heading;

        private static IFinancialStatementReport ProfitAndLoss(IPlugin plugin)
        {
            IFinancialStatementReport report = plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 2);
            Assert.True(plugin.AddProfitAndLossReportData(report, Feb1, Feb29, 2));
            return report;
        }

        [Fact]
        public void NameEndpointAndIcon()
        {
            IPlugin plugin = new QuickbooksPlugin();
            Assert.Equal("QuickBooks Online", plugin.Name);
            Assert.Equal("https://www.intuit.com/", plugin.EndpointUrl);
            Assert.Equal(36, plugin.Icon.Width);
        }

        [Fact]
        public void CreateConnectionRequiresBothKeys()
        {
            IPlugin plugin = new QuickbooksPlugin();
            bool codeRequired;
            Assert.Throws<ArgumentException>(() => plugin.CreateConnection("", "L-1", out codeRequired));
            Assert.Throws<ArgumentException>(() => plugin.CreateConnection("user-1", null, out codeRequired));
        }

        [Fact]
        public void AuthorizeConnectionFetchesTheTokensOfTheSignedInUserKeyOnly()
        {
            using (var server = new StubServer(Ledger.Sample()))
            {
                IPlugin plugin = StubServer.Create("user-2");
                server.SignIn("someone-else");
                Assert.False(plugin.AuthorizeConnection(null));
                server.SignIn("user-2");
                Assert.True(plugin.AuthorizeConnection(null));
            }
        }

        [Fact]
        public void ProfitAndLossGivesEachAccountsSumPerPeriodWithItsTyping()
        {
            using (var server = new StubServer(Ledger.Sample()))
            {
                IPlugin plugin = server.Connect();
                IFinancialStatementReport report = ProfitAndLoss(plugin);

                Assert.Equal(FinancialStatement.Income, report.FinancialStatementType);
                Assert.Equal(new[] { 4000.0, 0 }, report.GetRow("79").Data);
                Assert.Equal(new[] { 0, 1250.0 }, report.GetRow("1").Data);
                Assert.Equal(new[] { 800.0, 800 }, report.GetRow("11").Data);
                Assert.False(report.ContainsRow("35"));
                IFinancialStatementReportRow cogs = report.GetRow("80");
                Assert.Equal(AccountType.IncomeStatementCostOfGoodsSold, cogs.AccountType);
                Assert.Equal(AccountClass.Expense, cogs.AccountClassType);
                Assert.Equal(AccountSubClass.NoneOrOther, cogs.AccountSubClassType);
                Assert.Equal(AccountType.IncomeStatementRevenue, report.GetRow("1").AccountType);
                Assert.Same(report, plugin.Reports.Single());
                Assert.Equal(new[] { 2500.0, 1250 }, report.GetRow(Heading("Gross Profit")).Data);
                IFinancialStatementReportRow net = report.GetRow(Heading("Net Income"));
                Assert.Equal(new[] { 1700.0, 450 }, net.Data);
                Assert.Equal(AccountType.IncomeStatementNetProfitAfterTax, net.AccountType);
                Assert.False(report.ContainsRow(Heading("Total Income")));
            }
        }

        [Fact]
        public void BalanceSheetGivesEachBalanceAtEachDateAndTotalEquity()
        {
            using (var server = new StubServer(Ledger.Sample()))
            {
                IPlugin plugin = server.Connect();
                IFinancialStatementReport report = plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 2);
                Assert.True(plugin.AddBalanceSheetReportData(report, Feb29, 2));

                Assert.Equal(FinancialStatement.BalanceSheet, report.FinancialStatementType);
                IFinancialStatementReportRow bank = report.GetRow("35");
                Assert.Equal(new[] { 7700.0, 12150 }, bank.Data);
                Assert.Equal(AccountType.BalanceSheetCashClosingBalance, bank.AccountType);
                Assert.Equal(AccountClass.Asset, bank.AccountClassType);
                Assert.Equal(AccountSubClass.CurrentAsset, bank.AccountSubClassType);
                Assert.Equal(new[] { 4000.0, 0 }, report.GetRow("84").Data);
                IFinancialStatementReportRow equity = report.GetRow(Heading("Total Equity"));
                Assert.Equal(new[] { 11700.0, 12150 }, equity.Data);
                Assert.Equal(AccountType.BalanceSheetTotalEquity, equity.AccountType);
                Assert.False(report.ContainsRow(Heading("Net Income")));
            }
        }

        [Fact]
        public void ClearReportsEmptiesTheListAndResetReloadsTheAccountList()
        {
            Ledger ledger = Ledger.Sample();
            using (var server = new StubServer(ledger))
            {
                IPlugin plugin = server.Connect();
                ProfitAndLoss(plugin);
                plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1);
                Assert.Equal(2, plugin.Reports.Count);
                plugin.ClearReports();
                Assert.Empty(plugin.Reports);

                server.Write(ledger.Account("90", "Consulting", "Revenue", "Income", "ServiceFeeIncome").Entry("2024-01-05", "90", 300));
                Assert.False(plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 1).ContainsRow("90"));
                plugin.Reset();
                Assert.Empty(plugin.Reports);
                Assert.Equal(300, plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 1).GetRow("90").Data[0]);
            }
        }

        [Fact]
        public void TotalFirstSeenInALaterPeriodGoesToThatPeriod()
        {
            Ledger ledger = Ledger.Sample().Account("25", "Interest Earned", "Revenue", "Other Income", "InterestEarned")
                .Entry("2024-02-29", "25", 12.5);
            using (var server = new StubServer(ledger))
            {
                IFinancialStatementReport report = ProfitAndLoss(server.Connect());
                Assert.Equal(new[] { 0, 12.5 }, report.GetRow(Heading("Net Other Income")).Data);
                Assert.Equal(AccountType.IncomeStatementInterestOnCash, report.GetRow("25").AccountType);
            }
        }

        [Fact]
        public void RowOfAnAccountMissingFromTheAccountListIsLeftOut()
        {
            Ledger ledger = Ledger.Sample().Account("60", "Old Sales", "Revenue", "Income", "SalesOfProductIncome", active: false)
                .Entry("2024-01-09", "60", 99);
            using (var server = new StubServer(ledger))
            {
                IFinancialStatementReport report = ProfitAndLoss(server.Connect());
                Assert.False(report.ContainsRow("60"));
                Assert.Equal(new[] { 2599.0, 1250 }, report.GetRow(Heading("Gross Profit")).Data);
            }
        }

        [Fact]
        public void UnmappedSubtypeFallsBackToTheAccountType()
        {
            Ledger ledger = Ledger.Sample().Account("70", "Deposits", "Asset", "Other Current Asset", "NoSuchSubtype")
                .Account("71", "Loan", "Liability", "Long Term Liability", "")
                .Entry("2024-01-03", "70", 500).Entry("2024-01-03", "71", 2000);
            using (var server = new StubServer(ledger))
            {
                IPlugin plugin = server.Connect();
                IFinancialStatementReport report = plugin.InitializeBalanceSheetReport(Periodicity.Monthly, Jan31, 1);
                Assert.Equal(AccountType.BalanceSheetOtherCurrentAssets, report.GetRow("70").AccountType);
                Assert.Equal(AccountSubClass.CurrentAsset, report.GetRow("70").AccountSubClassType);
                Assert.Equal(AccountType.BalanceSheetOtherNonCurrentLiabilities, report.GetRow("71").AccountType);
                Assert.Equal(AccountSubClass.NonCurrentLiability, report.GetRow("71").AccountSubClassType);
            }
        }

        [Fact]
        public void AccountListIsReadPastTheFirstPageOf500()
        {
            Ledger ledger = Ledger.Sample();
            for (int i = 0; i < 500; i++)
                ledger.Account("x" + i, "Unused " + i, "Expense", "Expense", "Travel");
            ledger.Account("501", "Bank Fees", "Expense", "Expense", "BankCharges").Entry("2024-01-08", "501", 25);
            using (var server = new StubServer(ledger))
            {
                IFinancialStatementReport report = ProfitAndLoss(server.Connect());
                Assert.Equal(AccountType.IncomeStatementOperatingExpenditure, report.GetRow("501").AccountType);
            }
        }

        [Fact]
        public void ServiceFailureBecomesPluginApiException()
        {
            IPlugin plugin;
            using (var server = new StubServer(Ledger.Sample()))
                plugin = server.Connect();
            Assert.Throws<PluginApiException>(() => plugin.InitializeProfitAndLossReport(Periodicity.Monthly, Jan1, Jan31, 1));
        }
    }
}
