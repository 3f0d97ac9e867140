/*
 * Builds profit-and-loss and balance-sheet statements from QuickBooks report data. Each Initialize
 * method loads the plugin's accounts, creates an empty report for its statement type and dates,
 * fills it as period 1 through the matching FAdd method, and then registers it with the plugin. If
 * the fill fails, it throws instead of registering. Each FAdd method runs a named QuickBooks
 * report and passes its rows to the shared AddReportDataCore walker. The two FAdd methods differ
 * only in the report name, the dates and the balance-sheet flag. With a null plugin, Initialize
 * returns null and runs nothing.
 */
using System;
using Intuit.Ipp.Data;
using Intuit.Ipp.ReportService;
using Intuit.Ipp.Core;

namespace ixroVel
{
    internal class QuickbooksProfitAndLossReport : QuickbooksReport
    {
        public static pelreFen.IFinancialStatementReport InitializeProfitAndLossReport(ixroVel.QuickbooksPlugin currentPlugin, pelreFen.Periodicity per, DateTime dtStart, DateTime dtEnd, int term)
        {
            ixroVel.FinancialStatementReport finstatementreport = null;
            if (currentPlugin != null)
            {
                currentPlugin.LoadAllAccounts();
                finstatementreport = new ixroVel.FinancialStatementReport(pelreFen.FinancialStatement.Income,
                    per, dtStart, dtEnd, term);
                // The plugin and report are non-null here and 1 is greater than 0, so this call
                // returns false only when RunReport returns null.
                if (FAddProfitAndLossReportData(currentPlugin, finstatementreport, dtStart, dtEnd, 1 /* periodNumber*/))
                {
                    currentPlugin.AddReport(finstatementreport);
                }
                else
                {
                    throw new pelreFen.PluginApiException("Could not initialize balance sheet report.");

                }
            }
            return finstatementreport;
        }
        /// <summary>
        /// Add report data to the report block
        /// </summary>
        public static bool FAddProfitAndLossReportData(ixroVel.QuickbooksPlugin currentPlugin, pelreFen.IFinancialStatementReport finstatementreportPnl, DateTime dtStart, DateTime dtEnd, int periodNumber)
        {
            bool success = false;
            // Returns false without running any report when the plugin or target report is null or
            // when the period is zero or negative.
            if (currentPlugin != null && finstatementreportPnl != null && periodNumber > 0)
            {
                // The cast in the call below throws InvalidCastException if the caller's report is
                // another implementation of the interface.
                Intuit.Ipp.Data.Report report = RunReport(currentPlugin, "ProfitAndLoss", dtStart, dtEnd);
                if (report != null)
                {
                    pelreFen.IFinancialStatementReportRow finsrrPriorAdded = null;
                    // The false flag marks profit-and-loss data; the balance-sheet loader passes
                    // true. finsrrPriorAdded starts null and is passed by reference so the shared
                    // row walker can set it.
                    AddReportDataCore(currentPlugin, report.Rows, (ixroVel.FinancialStatementReport)finstatementreportPnl, false, periodNumber, ref finsrrPriorAdded);
                    // Success only means a report came back; this method does not check the
                    // outcome of the row walk.
                    success = true;
                }
            }
            return success;
        }
    }

    internal class QuickbooksBalanceSheetReport : QuickbooksReport
    {
        /// <summary>
        /// Same flow as the profit-and-loss initializer, but a single date serves as both the start
        /// and the end of the new report.
        /// </summary>
        public static pelreFen.IFinancialStatementReport InitializeBalanceSheetReport(ixroVel.QuickbooksPlugin currentPlugin, pelreFen.Periodicity per, DateTime dtBalanceSheet, int term)
        {
            ixroVel.FinancialStatementReport finstatementreport = null;
            if (currentPlugin != null)
            {
                currentPlugin.LoadAllAccounts();
                finstatementreport = new ixroVel.FinancialStatementReport(pelreFen.FinancialStatement.BalanceSheet,
                    per, dtBalanceSheet, dtBalanceSheet, term);
                if (FAddBalanceSheetReportData(currentPlugin, finstatementreport, dtBalanceSheet, 1 /* periodNumber*/))
                {
                    currentPlugin.AddReport(finstatementreport);
                }
                else
                {
                    throw new pelreFen.PluginApiException("Could not initialize balance sheet report.");

                }
            }
            return finstatementreport;
        }
        /// <summary>
        /// Add report data to the report block
        /// </summary>
        public static bool FAddBalanceSheetReportData(ixroVel.QuickbooksPlugin currentPlugin, pelreFen.IFinancialStatementReport finstatementreportBal, DateTime dtBalanceSheet, int periodNumber)
        {
            bool success = false;
            if (currentPlugin != null && finstatementreportBal != null && periodNumber > 0)
            {
                // The one balance-sheet date is passed as both ends of the range.
                Intuit.Ipp.Data.Report report = RunReport(currentPlugin, "BalanceSheet", dtBalanceSheet, dtBalanceSheet);
                if (report != null)
                {
                    pelreFen.IFinancialStatementReportRow finsrrPriorAdded = null;
                    AddReportDataCore(currentPlugin, report.Rows, (ixroVel.FinancialStatementReport)finstatementreportBal, true, periodNumber, ref finsrrPriorAdded);
                    success = true;
                }
            }
            return success;
        }
    
    }
    
  /// <summary>
  /// Kinds a report row can take. The plain row, section and summary row have the explicit values 0
  /// to 2, and -1 stands for any other kind.
  /// </summary>
  internal enum DynamicReportRowType
  {
      NoneOrOther = -1,

      Row = 0,

      Section = 1,

      SummaryRow = 2,
  }
}
