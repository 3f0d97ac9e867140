/*
 * Turns Intuit IPP report rows into rows of a FinancialStatementReport, writing one period's
 * values per pass. RunReport sets the date range on the plugin's shared report service and runs a
 * named report. AddReportDataCore then walks the returned Row tree depth first, asking
 * GetDynamicReportRowData for each row's title, value and account id. Rows already in the target
 * get their period slot overwritten; missing ones are added. New account rows are typed through
 * the plugin's account lookup, the classification switch, the subtype dictionary and an
 * account-type fallback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Intuit.Ipp.Data;
using Intuit.Ipp.ReportService;
using pelreFen;

namespace ixroVel
{
    /// <summary>
    /// Holds only static helpers. The protected members are reached from this class and classes
    /// derived from it. Nothing here keeps state between calls except what the plugin's report
    /// service and the passed report target hold.
    /// </summary>
    internal class QuickbooksReport
    {
        /// <summary>
        /// Runs the named report over the given range and returns the service's Report. It returns
        /// null when the plugin or its report service is missing, so callers must check for null
        /// before reading rows.
        /// </summary>
        protected static Report RunReport(QuickbooksPlugin currentPlugin, string strReportName, DateTime dtStart, DateTime dtEnd)
        {
            Report reportResult = null;

            if (currentPlugin != null && currentPlugin.QbReportService != null)
            {
                // Both dates are written into properties of the plugin's one report service object
                // before the report runs, so they stay set on that object for later runs until
                // changed again. The format yyyy-M-d drops leading zeros, so month 3 day 5 is
                // written as 3 and 5 rather than 03 and 05.
                currentPlugin.QbReportService.start_date = dtStart.ToString("yyyy-M-d");
                currentPlugin.QbReportService.end_date = dtEnd.ToString("yyyy-M-d");
                // Both dates are set before this call. If ExecuteReport ran first, it would use
                // whatever range the service already held.
                reportResult = currentPlugin.QbReportService.ExecuteReport(strReportName);
            }

            return reportResult;
        }
        /// <summary>
        /// Merges one level of report rows into the target for a single period, then recurses into
        /// each row's nested Rows, so one top-level call handles a whole report tree. periodNumber
        /// is one-based and picks the slot Data[periodNumber - 1]. fBalanceSheet only decides which
        /// total-row titles get a special account type. Slots are never cleared, so values from
        /// earlier periods survive, and a row found again later has only its slot for that period
        /// overwritten.
        /// </summary>
        protected static void AddReportDataCore(QuickbooksPlugin currentPlugin,
            Intuit.Ipp.Data.Row[] rgrowReport,
            FinancialStatementReport finstatementreportTarget,
            bool fBalanceSheet,
            int periodNumber,
            ref IFinancialStatementReportRow finsrrPriorAdded)
        {
            // A null argument, a period below one or an empty row array makes the call do nothing,
            // including no recursion. The period check keeps periodNumber - 1 from going negative.
            if (currentPlugin != null && rgrowReport != null && finstatementreportTarget != null &&
                    periodNumber > 0 && rgrowReport.Length > 0)
            {
                // The bounds come from the array itself, so the loop works for any lower bound. A
                // null entry is skipped along with its children, because the child walk sits
                // inside the null check.
                for (int i = rgrowReport.GetLowerBound(0); i <= rgrowReport.GetUpperBound(0); i++)
                {
                    Intuit.Ipp.Data.Row row = rgrowReport[i];
                    if (row != null)
                    {
                        DynamicReportRowType reportRowType;
                        string strTitleOrHeading;
                        string strData;
                        string strAccountId;
                        bool fTitleOrHeadingFound;
                        bool fDataFound;
                        bool fAccountIdFound;
                        // The out values stay as empty strings and false flags unless the row's
                        // shape matches a case GetDynamicReportRowData recognises. A data row can
                        // come back reclassified as Section.
                        GetDynamicReportRowData(row,
                            out reportRowType,
                            out strTitleOrHeading,
                            out strData,
                            out strAccountId,
                            out fTitleOrHeadingFound,
                            out fDataFound,
                            out fAccountIdFound);
                        string strRowIdentifier;
                        IFinancialStatementReportRow finsrTarget;
                        IFinancialStatementReportRow finsrAdded;
                        IFinancialStatementReportRow finsrAccountRow;
                        // Rows typed NoneOrOther match neither case and add nothing themselves,
                        // but their nested Rows are still walked below.
                        switch (reportRowType)
                        {
                            case DynamicReportRowType.Section:
                                // A section needs both a title and a value. A section whose header
                                // has a title but no summary value is not stored, though its
                                // children still are.
                                if (fTitleOrHeadingFound)
                                {
                                    if (fDataFound)
                                    {
                                        // GetDynamicReportRowData sets no account id for section
                                        // rows, including data rows converted to sections. So the
                                        // key here in practice comes from the title through
                                        // GetNonAccountRowIdentifier.
                                        strRowIdentifier = fAccountIdFound ? strAccountId : FinancialStatementReportRow.GetNonAccountRowIdentifier(strTitleOrHeading);
                                        finsrTarget = finstatementreportTarget.GetRow(strRowIdentifier);
                                        if (finsrTarget != null)
                                        {
                                            // The slot is written only when the row has room for
                                            // this period. With periodNumber 3 and a Data length
                                            // of 2 the value is dropped, yet the row still becomes
                                            // the prior row. DoubleFromString turns the report's
                                            // text value into the stored number.
                                            if (finsrTarget.Data.Length > 0 && periodNumber <= finsrTarget.Data.Length)
                                            {
                                                finsrTarget.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strData);
                                            }
                                            // Existing rows found here, and account rows passed to
                                            // AddRowByAccountType, update the shared ref argument.
                                            // Because that argument runs through the recursion,
                                            // the outermost caller sees whatever was set last
                                            // anywhere in the tree.
                                            finsrrPriorAdded = finsrTarget;
                                        }
                                        else
                                        {
                                            // A missing section is added under its identifier and
                                            // title with the target's Term. This new row is not
                                            // assigned to finsrrPriorAdded, unlike the
                                            // existing-row branches.
                                            finsrAdded = finstatementreportTarget.AddRow(strRowIdentifier, strTitleOrHeading, finstatementreportTarget.Term, false, null, null);
                                            if (finsrAdded != null)
                                            {
                                                if (finsrAdded.Data.Length > 0 && periodNumber <= finsrAdded.Data.Length)
                                                {
                                                    // A newly added row gets the value in its
                                                    // period's slot, as a row that already exists does.
                                                    finsrAdded.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strData);
                                                }
                                                // Only rows added in this call are tagged, so a
                                                // total row already in the target from an earlier
                                                // period keeps whatever AccountType it had.
                                                // string.Contains is ordinal and case-sensitive, so
                                                // a title with different casing is not tagged.
                                                if (fBalanceSheet)
                                                {
                                                    if (strTitleOrHeading.Contains("Total Equity") ||
                                                        strTitleOrHeading.Contains("Total shareholders' equity"))
                                                    {
                                                        finsrAdded.AccountType = AccountType.BalanceSheetTotalEquity;
                                                    }
                                                }
                                                else
                                                {
                                                    // On income statements, a title containing Net
                                                    // Income or Net Earnings marks the row as net profit
                                                    // after tax. For example, a new summary titled Net
                                                    // Income with value 1200.00 becomes a row holding
                                                    // 1200 in this period's slot, with that type.
                                                    if (strTitleOrHeading.Contains("Net Income") ||
                                                        strTitleOrHeading.Contains("Net Earnings"))
                                                    {
                                                        finsrAdded.AccountType = AccountType.IncomeStatementNetProfitAfterTax;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                break;

                            // Data rows are stored only when they carry a title, a value and an
                            // account id. A data row without an id is dropped, because these rows
                            // are keyed by the id.
                            case DynamicReportRowType.Row:
                                if (fTitleOrHeadingFound)
                                {
                                    if (fDataFound)
                                    {
                                        if (fAccountIdFound)
                                        {
                                            // An existing row keyed by the account id gets this
                                            // period's value in place and becomes the prior row.
                                            // So the same account read for periods 1 and 2 fills
                                            // Data[0] and then Data[1] of one row.
                                            finsrAccountRow = finstatementreportTarget.GetRow(strAccountId);
                                            if (finsrAccountRow != null)
                                            {
                                                if (finsrAccountRow.Data.Length > 0 && periodNumber <= finsrAccountRow.Data.Length)
                                                {
                                                    finsrAccountRow.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strData);
                                                }
                                                finsrrPriorAdded = finsrAccountRow;
                                            }
                                            else
                                            {
                                                // For an account not yet in the target, the plugin
                                                // resolves the id to its Account. When that lookup
                                                // returns null, the row is skipped without error.
                                                Account accParent = currentPlugin.GetAccountFromAccountId(strAccountId);
                                                if (accParent != null)
                                                {
                                                    // The classification switch throws ArgumentException
                                                    // for any classification outside the five mapped
                                                    // ones. Nothing in this method catches it, so one
                                                    // such account ends the rest of the walk and leaves
                                                    // the rows added so far in the target.
                                                    AccountClass accountclTarget = _AccountClassFromQbClassification(accParent.Classification);
                                                    AccountSubClass accountsubclassTarget;
                                                    AccountType accounttypeTarget;
                                                    // Subclass and type come from the account's subtype
                                                    // when the dictionary has it, otherwise from its
                                                    // account type. An unmapped account type throws,
                                                    // with the same effect as above.
                                                    _AccountSubClassAndTypeFromQbAccount(accParent, out accountsubclassTarget, out accounttypeTarget);
                                                    // The raw text value and the period number are
                                                    // passed through, so string conversion and slot
                                                    // choice happen inside AddRowByAccountType. The next
                                                    // line writes the subclass onto whatever
                                                    // finsrrPriorAdded refers to after this call
                                                    // returns, so the two lines must stay in this order.
                                                    finstatementreportTarget.AddRowByAccountType(accounttypeTarget, accountclTarget, false, strAccountId, strTitleOrHeading, strData, periodNumber, ref finsrrPriorAdded);
                                                    finsrrPriorAdded.AccountSubClassType = accountsubclassTarget;
                                                }
                                            }
                                        }
                                    }
                                }
                                break;
                        }

                        // Children are walked after the row's own data and in array order, so a
                        // section's summary is stored before the rows nested under it. Recursion
                        // depth follows the nesting of the report.
                        object[] rgobjectAnyObjects = row.AnyIntuitObjects as object[];

                        if (rgobjectAnyObjects != null)
                        {
                            foreach (object oScan in rgobjectAnyObjects)
                            {
                                // The exact type comparison accepts only Rows objects themselves,
                                // not subclasses. Other object kinds, such as Header or Summary,
                                // are passed over here because GetDynamicReportRowData has already
                                // read them.
                                if (oScan.GetType() == typeof(Intuit.Ipp.Data.Rows))
                                {
                                    Intuit.Ipp.Data.Rows rows = oScan as Intuit.Ipp.Data.Rows;
                                    // Empty or missing child arrays are skipped before the call;
                                    // the callee's own guard would also ignore them.
                                    if (rows.Row != null && rows.Row.Length > 0)
                                    {
                                        // The recursive call passes the same target, statement
                                        // kind, period and ref slot, so one prior-row reference
                                        // runs through the whole tree.
                                        AddReportDataCore(currentPlugin, rows.Row, finstatementreportTarget, fBalanceSheet, periodNumber,
                                            ref finsrrPriorAdded);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Reads one report row into title, value and account id strings, each paired with a flag
        /// that is true only when its string is non-empty. The row type starts from the row's own
        /// type but can change from Row to Section. Nothing is written to any report;
        /// AddReportDataCore decides what to do with the results.
        /// </summary>
        protected static void GetDynamicReportRowData(Intuit.Ipp.Data.Row reportRow, out DynamicReportRowType reportrowtRow,
            out string strTitleOrHeading, out string strData, out string strAccountId,
            out bool fTitleOrHeadingFound, out bool fDataFound, out bool fAccountIdFound)
        {
            // All outs are assigned up front, so every early return and unmatched shape leaves
            // empty strings and false flags.
            strTitleOrHeading = string.Empty;
            strData = string.Empty;
            strAccountId = string.Empty;
            fTitleOrHeadingFound = false;
            fDataFound = false;
            fAccountIdFound = false;

            // The type is set before the switch and may be overwritten in the Row case.
            reportrowtRow = _GetReportRowType(reportRow.type);
            switch (reportrowtRow)
            {
                case DynamicReportRowType.Section:
                    // A section without a group yields no title or value.
                    if (reportRow.group != null)
                    {
                        Intuit.Ipp.Data.Summary summary;
                        Intuit.Ipp.Data.Header header;
                        object[] rgobjectAnyIntuitObjects = reportRow.AnyIntuitObjects as object[];
                        if (rgobjectAnyIntuitObjects != null)
                        {
                            // The first Header in the row supplies the title from its first
                            // column, and any later headers are ignored. A header with no columns
                            // leaves the title empty.
                            foreach (object oInt in rgobjectAnyIntuitObjects)
                            {
                                header = oInt as Intuit.Ipp.Data.Header;
                                if (header != null)
                                {
                                    if (header.ColData.Length > 0)
                                    {
                                        strTitleOrHeading = header.ColData[0].value;
                                        fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                    }
                                    break;
                                }
                            }

                            // When a section's only child object is a two-column Summary, the
                            // title and value come from it, replacing any header title. With one
                            // column, the title is kept and the value is forced to 0.00 with
                            // fDataFound set, so the section is still stored with zero for this
                            // period. If that one object is a Header, the cast gives null and only
                            // the header title stands.
                            if (rgobjectAnyIntuitObjects.Length == 1)
                            {
                                summary = rgobjectAnyIntuitObjects[0] as Intuit.Ipp.Data.Summary;
                                if (summary != null)
                                {
                                    if (summary.ColData.Length == 2)
                                    {
                                        strTitleOrHeading = summary.ColData[0].value;
                                        fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                        strData = summary.ColData[1].value;
                                        fDataFound = !string.IsNullOrEmpty(strData);
                                    }
                                    else if (summary.ColData.Length == 1)
                                    {
                                        strTitleOrHeading = summary.ColData[0].value;
                                        fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                        strData = "0.00";
                                        fDataFound = true;
                                    }
                                }
                            }
                            else if (reportRow.group == "Equity" || reportRow.group == "TotalShareHoldersEquityNode")
                            {
                                if (rgobjectAnyIntuitObjects.Length == 3)
                                {
                                    foreach (object oInt in rgobjectAnyIntuitObjects)
                                    {
                                        summary = oInt as Intuit.Ipp.Data.Summary;
                                        if (summary != null && summary.ColData.Length == 2)
                                        {
                                            strTitleOrHeading = summary.ColData[0].value;
                                            fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                            strData = summary.ColData[1].value;
                                            fDataFound = !string.IsNullOrEmpty(strData);

                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }

                    break;

                // For data rows, only the first ColData array among the row's objects is read. The
                // break after it stops the scan whether or not its shape matched.
                case DynamicReportRowType.Row:
                    object[] rgobjectDataRowObjects = reportRow.AnyIntuitObjects as object[];
                    if (rgobjectDataRowObjects != null)
                    {
                        foreach (object oInt in rgobjectDataRowObjects)
                        {
                            Intuit.Ipp.Data.ColData[] rgobjectCols = oInt as Intuit.Ipp.Data.ColData[];
                            if (rgobjectCols != null)
                            {
                                // Two columns are read as a name column and an amount column: the
                                // first gives the title and, through its id, the account id; the
                                // second gives the value. For example, columns Checking with id 35
                                // and 1500.00 yield title Checking, account id 35 and data
                                // 1500.00.
                                if (rgobjectCols.Length == 2)
                                {
                                    strTitleOrHeading = rgobjectCols[0].value;
                                    fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                    strAccountId = rgobjectCols[0].id;
                                    fAccountIdFound = !string.IsNullOrEmpty(strAccountId);
                                    strData = rgobjectCols[1].value;
                                    fDataFound = !string.IsNullOrEmpty(strData);
                                    return;
                                }
                                else if (rgobjectCols.Length == 1)
                                {
                                    // A single-column data row in the TotalShareHoldersEquityNode
                                    // group has no amount, so it gets 0.00 and is reported as a
                                    // Section. AddReportDataCore then stores it through the
                                    // section branch, keyed by its title, since no account id is
                                    // set.
                                    if (reportRow.group != null && reportRow.group == "TotalShareHoldersEquityNode")
                                    {
                                        strTitleOrHeading = rgobjectCols[0].value;
                                        fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                        strData = "0.00";
                                        fDataFound = true;
                                        reportrowtRow = DynamicReportRowType.Section; // convert to a section type to process as such
                                        return;
                                    }
                                }
                                // This is reached for arrays of other lengths and for single
                                // columns outside that group. The row keeps the defaults and is
                                // skipped by the caller.
                                break;
                            }
                        }

                        break;
                    }

                    // This is reached only when the row has no object array.
                    break;
            }
        }
        /// <summary>
        /// Maps the SDK's row type to the local one. Only Data and Section are recognised; every
        /// other value becomes NoneOrOther, for which AddReportDataCore stores nothing.
        /// </summary>
        private static DynamicReportRowType _GetReportRowType(RowTypeEnum qbRowType)
        {
            switch (qbRowType)
            {
                case RowTypeEnum.Data:
                    return DynamicReportRowType.Row;

                case RowTypeEnum.Section:
                    return DynamicReportRowType.Section;

                default:
                    return DynamicReportRowType.NoneOrOther;
            }
        }

        /// <summary>
        /// Maps an account subtype name to the host subclass and type. Keys use the default
        /// ordinal, case-sensitive comparer, so a subtype spelled with different case falls back to
        /// the AccountType switch. Income and expense entries use NoneOrOther because the host
        /// subclasses here cover only balance sheet groups. Adding a duplicate key would throw when
        /// the type initialises and make the whole class unusable.
        /// </summary>
        private static readonly Dictionary<string, AccInfo> _vmapQbSubTypeToAccInfo =
            new Dictionary<string, AccInfo>
            {
                { "CashOnHand", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },
                { "Checking", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },
                { "MoneyMarket", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },
                { "RentsHeldInTrust", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },
                { "Savings", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },
                { "TrustAccounts", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetCashClosingBalance) },

                { "AllowanceForBadDebts", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "DevelopmentCosts", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "EmployeeCashAdvances", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "OtherCurrentAssets", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },

                { "Inventory", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetInventory) },

                { "Investment_MortgageRealEstateLoans", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "Investment_Other", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "Investment_TaxExemptSecurities", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "Investment_USGovernmentObligations", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },

                { "LoansToOfficers", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "LoansToOthers", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "LoansToStockholders", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                
                { "PrepaidExpenses", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "Retainage", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },
                { "UndepositedFunds", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetOtherCurrentAssets) },

                { "AccumulatedDepletion", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "AccumulatedDepreciation", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "DepletableAssets", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },

                { "FurnitureAndFixtures", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "Land", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "LeaseholdImprovements", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "OtherFixedAssets", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },

                { "AccumulatedAmortization", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookIntangibles) },
                { "Buildings", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "IntangibleAssets", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookIntangibles) },

                { "MachineryAndEquipment", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },
                { "Vehicles", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookAssets) },

                { "LeaseBuyout", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetOtherNonCurrentAssets) },
                { "OtherLongTermAssets", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetOtherNonCurrentAssets) },
                { "SecurityDeposits", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetOtherNonCurrentAssets) },

                { "AccumulatedAmortizationOfOtherAssets", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookIntangibles) },
                { "Goodwill", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookIntangibles) },
                { "Licenses", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetBookIntangibles) },
                { "OrganizationalCosts", new AccInfo(AccountSubClass.NonCurrentAsset, AccountType.BalanceSheetOtherNonCurrentAssets) },

                { "AccountsReceivable", new AccInfo(AccountSubClass.CurrentAsset, AccountType.BalanceSheetTradeDebtors) },

                { "OpeningBalanceEquity", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "PartnersEquity", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "RetainedEarnings", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetRetainedProfitsOpeningBalance) },

                { "AccumulatedAdjustment", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetRetainedProfitsOpeningBalance) },

                { "OwnersEquity", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "PaidInCapitalOrSurplus", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "PartnerContributions", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "PartnerDistributions", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "PreferredStock", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },

                { "CommonStock", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },
                { "TreasuryStock", new AccInfo(AccountSubClass.Equity, AccountType.BalanceSheetOrdinaryEquity) },

                { "AdvertisingPromotional", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "BadDebts", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "BankCharges", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "CharitableContributions", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "Entertainment", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "EntertainmentMeals", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "EquipmentRental", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "GlobalTaxExpense", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementTaxExpense) },
                { "Insurance", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },

                { "InterestPaid", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementDebtInterestExpense) },

                { "LegalProfessionalFees", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "OfficeGeneralAdministrativeExpenses", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "OtherMiscellaneousServiceCost", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "PromotionalMeals", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "RentOrLeaseOfBuildings", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "RepairMaintenance", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "ShippingFreightDelivery", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "SuppliesMaterials", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "Travel", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "TravelMeals", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "Utilities", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "Auto", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "CostOfLabor", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "DuesSubscriptions", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },
                { "PayrollExpenses", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOperatingExpenditure) },

                { "TaxesPaid", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementTaxExpense) },

                { "Depreciation", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementBookAssetsDepreciation) },

                { "ExchangeGainOrLoss", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherOperatingExpenditure) },
                { "OtherMiscellaneousExpense", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherOperatingExpenditure) },
                { "PenaltiesSettlements", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherOperatingExpenditure) },

                { "Amortization", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementBookIntangiblesAmortization) },

                { "EquipmentRentalCos", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementCostOfGoodsSold) },
                { "OtherCostsOfServiceCos", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementCostOfGoodsSold) },
                { "ShippingFreightDeliveryCos", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementCostOfGoodsSold) },
                { "SuppliesMaterialsCogs", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementCostOfGoodsSold) },
                { "CostOfLaborCos", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementCostOfGoodsSold) },

                { "AccountsPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetTradeCreditors) },
                { "CreditCard", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetTradeCreditors) },

                { "NotesPayable", new AccInfo(AccountSubClass.NonCurrentLiability, AccountType.BalanceSheetDebt) },
                { "OtherLongTermLiabilities", new AccInfo(AccountSubClass.NonCurrentLiability, AccountType.BalanceSheetOtherNonCurrentLiabilities) },
                { "ShareholderNotesPayable", new AccInfo(AccountSubClass.NonCurrentLiability, AccountType.BalanceSheetOtherNonCurrentLiabilities) },

                { "DirectDepositPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "LineOfCredit", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "LoanPayable", new AccInfo(AccountSubClass.NonCurrentLiability, AccountType.BalanceSheetDebt) },

                { "GlobalTaxPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "GlobalTaxSuspense", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },

                { "OtherCurrentLiabilities", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "PayrollClearing", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetEmploymentPayables) },
                { "PayrollTaxPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetEmploymentPayables) },
                { "PrepaidExpensesPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "RentsInTrustLiability", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "TrustAccountsLiabilities", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },

                { "FederalIncomeTaxPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },
                { "InsurancePayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetTradeCreditors) },

                { "SalesTaxPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetGSTPayable) },

                { "StateLocalIncomeTaxPayable", new AccInfo(AccountSubClass.CurrentLiability, AccountType.BalanceSheetOtherCurrentLiabilities) },

                { "NonProfitIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementRevenue) },
                { "OtherPrimaryIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementRevenue) },
                { "SalesOfProductIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementRevenue) },
                { "ServiceFeeIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementRevenue) },
                { "DiscountsRefundsGiven", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementRevenue) },

                { "DividendIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherRevenue) },

                { "InterestEarned", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementInterestOnCash) },

                { "OtherInvestmentIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherRevenue) },
                { "OtherMiscellaneousIncome", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherRevenue) },
                { "TaxExemptInterest", new AccInfo(AccountSubClass.NoneOrOther, AccountType.IncomeStatementOtherRevenue) }
            };

        /// <summary>
        /// Pairs the subclass and type for one dictionary entry. As a struct with readonly fields,
        /// each lookup hands back a copy that cannot change the table.
        /// </summary>
        private struct AccInfo
        {
            public readonly AccountSubClass AccountSubCl;
            public readonly AccountType Acc;

            public AccInfo(AccountSubClass accountsubclNew, AccountType accNew)
            {
                AccountSubCl = accountsubclNew;
                Acc = accNew;
            }
        }


        /// <summary>
        /// Maps the account's classification to the host AccountClass one to one for asset,
        /// liability, equity, revenue and expense. Any other value throws ArgumentException instead
        /// of falling back to a default.
        /// </summary>
        private static AccountClass _AccountClassFromQbClassification(AccountClassificationEnum qbclass)
        {
            AccountClass accresult;

            switch (qbclass)
            {
                case AccountClassificationEnum.Asset:
                    accresult = AccountClass.Asset;
                    break;

                case AccountClassificationEnum.Liability:
                    accresult = AccountClass.Liability;
                    break;

                case AccountClassificationEnum.Equity:
                    accresult = AccountClass.Equity;
                    break;

                case AccountClassificationEnum.Revenue:
                    accresult = AccountClass.Revenue;
                    break;

                case AccountClassificationEnum.Expense:
                    accresult = AccountClass.Expense;
                    break;

                default:
                    throw new System.ArgumentException("Missing mapping for AccountClassificationEnum!");
            }

            return accresult;
        }
        /// <summary>
        /// Chooses the subclass and type for an account: a non-empty subtype found in the
        /// dictionary wins, otherwise the broader AccountType decides. For example, subtype Savings
        /// gives CurrentAsset with a cash closing balance. A Bank account whose subtype is missing
        /// from the table reaches the same pair through the switch. An account type outside the
        /// switch throws.
        /// </summary>
        private static void _AccountSubClassAndTypeFromQbAccount(Account qbaccSource, out AccountSubClass accountsubclRow, out AccountType accRow)
        {
            // The empty check runs first because Dictionary throws on a null key.
            if (!string.IsNullOrEmpty(qbaccSource.AccountSubType) &&
                _vmapQbSubTypeToAccInfo.ContainsKey(qbaccSource.AccountSubType))
            {
                AccInfo accinfo = _vmapQbSubTypeToAccInfo[qbaccSource.AccountSubType];
                accountsubclRow = accinfo.AccountSubCl;
                accRow = accinfo.Acc;
            }
            else
            {
                // The fallback follows the table's grouping: income and expense types get
                // NoneOrOther with an income statement type, and asset and liability types get a
                // current or non-current subclass.
                switch (qbaccSource.AccountType)
                {
                    case AccountTypeEnum.Income:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.IncomeStatementRevenue;
                        break;

                    case AccountTypeEnum.CostofGoodsSold:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.IncomeStatementCostOfGoodsSold;
                        break;

                    case AccountTypeEnum.Expense:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.IncomeStatementOperatingExpenditure;
                        break;

                    case AccountTypeEnum.OtherExpense:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.IncomeStatementOtherOperatingExpenditure;
                        break;

                    case AccountTypeEnum.OtherIncome:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.IncomeStatementOtherRevenue;
                        break;

                    case AccountTypeEnum.Bank:
                        accountsubclRow = AccountSubClass.CurrentAsset;
                        accRow = AccountType.BalanceSheetCashClosingBalance;
                        break;

                    case AccountTypeEnum.AccountsReceivable:
                        accountsubclRow = AccountSubClass.CurrentAsset;
                        accRow = AccountType.BalanceSheetTradeDebtors;
                        break;

                    case AccountTypeEnum.Equity:
                        accountsubclRow = AccountSubClass.Equity;
                        accRow = AccountType.BalanceSheetOrdinaryEquity;
                        break;

                    case AccountTypeEnum.AccountsPayable:
                        accountsubclRow = AccountSubClass.CurrentLiability;
                        accRow = AccountType.BalanceSheetTradeCreditors;
                        break;

                    case AccountTypeEnum.CreditCard:
                        accountsubclRow = AccountSubClass.CurrentLiability;
                        accRow = AccountType.BalanceSheetTradeCreditors;
                        break;

                    case AccountTypeEnum.OtherAsset:
                        accountsubclRow = AccountSubClass.NonCurrentAsset;
                        accRow = AccountType.BalanceSheetOtherNonCurrentAssets;
                        break;

                    case AccountTypeEnum.FixedAsset:
                        accountsubclRow = AccountSubClass.NonCurrentAsset;
                        accRow = AccountType.BalanceSheetBookAssets;
                        break;

                    case AccountTypeEnum.OtherCurrentLiability:
                        accountsubclRow = AccountSubClass.CurrentLiability;
                        accRow = AccountType.BalanceSheetOtherCurrentLiabilities;
                        break;

                    case AccountTypeEnum.OtherCurrentAsset:
                        accountsubclRow = AccountSubClass.CurrentAsset;
                        accRow = AccountType.BalanceSheetOtherCurrentAssets;
                        break;

                    case AccountTypeEnum.LongTermLiability:
                        accountsubclRow = AccountSubClass.NonCurrentLiability;
                        accRow = AccountType.BalanceSheetOtherNonCurrentLiabilities;
                        break;
                    // Non-posting accounts map to NoneOrOther for both values rather than
                    // throwing, so they reach AddRowByAccountType with no specific type.
                    case AccountTypeEnum.NonPosting:
                        accountsubclRow = AccountSubClass.NoneOrOther;
                        accRow = AccountType.NoneOrOther;
                        break;
                    // This throws a plain Exception, unlike the ArgumentException from the
                    // classification mapping, so a caller catching only ArgumentException would
                    // not catch this one.
                    default:
                        throw new Exception("Missing mapping for AccountTypeEnum!");
                }
            }
        }

    }
}
