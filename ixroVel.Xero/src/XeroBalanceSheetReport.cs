using System;
using System.Diagnostics;

namespace ixroVel
{
    class XeroBalanceSheetReport : XeroReport
    {
        #region balance sheet report specific static methods

        /// <summary>
        /// Fetches the balance sheet for the given date and builds a new report with that date as
        /// both its start and end. Rows are loaded for the first period only. Returns null when the
        /// plugin, its repository or its report repository is missing, or when no report could be
        /// fetched. Service failures that exhaust the retries throw PluginApiResponseException.
        /// </summary>
        public static pelreFen.IFinancialStatementReport InitializeBalanceSheetReport(XeroPlugin currentPlugin, pelreFen.Periodicity per, DateTime date, int term)
        {
            FinancialStatementReport finstatementreportBal = null;

            // Each link is checked because the report repository is reached through the plugin's
            // repository.
            if ((currentPlugin != null) && (currentPlugin.Repository != null) && (currentPlugin.Repository.Reports != null))
            {
                XeroApi.Model.Report reportBalanceSheet = _RunDynamicReportWrapperBs(currentPlugin.Repository.Reports, date);
                if (reportBalanceSheet != null)
                {
                    // create the financial statement report object
                    finstatementreportBal = new FinancialStatementReport(pelreFen.FinancialStatement.BalanceSheet, per, date, date, term);

                    // preload accounts (to avoid repetitive calls to Xero)
                    currentPlugin.LoadAllAccounts();

                    // here, we have a balance sheet report's base report; let's populate the financial statement report (we'll add a single period for now)
                    pelreFen.AccountClass accountclKnown = pelreFen.AccountClass.NoneOrOther;
                    pelreFen.AccountSubClass accountsubclKnown = pelreFen.AccountSubClass.NoneOrOther;
                    bool fGroupedAccountsRowsAdded = false;
                    _LoadBalanceSheetReportRows(currentPlugin, reportBalanceSheet.Rows, ref finstatementreportBal, ref accountclKnown, ref accountsubclKnown, ref fGroupedAccountsRowsAdded);

                    // if a row for the grouped accounts was added, go through all rows and (as much as possible) fill in
                    // the rows that don't have accounts (like "TOTAL DEBTORS" or such)
                    if (fGroupedAccountsRowsAdded && (finstatementreportBal != null))
                        finstatementreportBal.TryToSetGroupedAccountsRowProperties();

                    // The report is registered with the plugin only when it was built; a null
                    // result is never added.
                    currentPlugin.AddReport(finstatementreportBal);
                }
            }

            return finstatementreportBal;
        }

        /// <summary>
        /// Walks the report tree depth first, in document order, and adds one row per distinct
        /// identifier with its value in the first period slot. The section class and subclass, and
        /// the grouped-sum flag, are passed by ref. A heading therefore stays in force for every
        /// later row in the walk, including rows after the section's own children, until another
        /// recognised heading replaces it.
        /// </summary>
        static void _LoadBalanceSheetReportRows(XeroPlugin currentPlugin, XeroApi.Model.ReportRow[] rgrowReport, ref FinancialStatementReport finstatementreportBal, ref pelreFen.AccountClass accountclKnown, ref pelreFen.AccountSubClass accountsubclKnown, ref bool fGroupedAccountsRowsAdded)
        {
            if ((currentPlugin != null) && (rgrowReport != null) && (finstatementreportBal != null) && (rgrowReport.Length > 0))
            {
                for (int i = rgrowReport.GetLowerBound(0); i <= rgrowReport.GetUpperBound(0); i++)
                {
                    XeroApi.Model.ReportRow row = rgrowReport[i];
                    if (row == null)
                        continue;

                    // check the type
                    string strRowType = row.RowType;
                    if (string.IsNullOrEmpty(strRowType))
                        continue;

                    // get the data from the row
                    DynamicReportRowType rrt = DynamicReportRowType.NoneOrOther;
                    string strRowTitle, strFinancialValue, strAccountId;
                    bool fTitleNotNull, fHasCellValues, fHasAccountId, fIsAccountGroupedSum;
                    XeroReport.GetDynamicReportRowData(row, ref rrt, out strRowTitle, out strFinancialValue, out strAccountId, out fTitleNotNull, out fHasCellValues, out fHasAccountId, out fIsAccountGroupedSum);

                    // based on the type of row, set the values
                    switch (rrt)
                    {
                        // A section usually comes with its title, cell values and type; the parent normally
                        // does not (might be added/reviewed later through update support, if need be) -
                        // unless we want to set the balance type (which we will).
                        // Looking through the Xero website, the typical section are:
                        // ASSETS, Bank, Current Assets, Fixed Assets, Non-Current Assets, LIABILITIES,
                        // Current Liabilities, Non-Current Liabilities, EQUITY.
                        // This is the place where we will (try to) determine what type of balance
                        // sheet row we will write (by section).
                        case DynamicReportRowType.Section:
                            {
                                _UpdateKnownAccountTypeTriggers(strRowTitle, ref accountclKnown, ref accountsubclKnown);
                            }
                            break;

                        // we'll support token row (and summary row - since summary rows can refer to accounts)
                        case DynamicReportRowType.Row:
                        case DynamicReportRowType.SummaryRow:
                            {
                                // Rows need a title and at least one cell. Account rows are keyed
                                // by account id, and others by a key derived from the title.
                                if (fTitleNotNull && fHasCellValues)
                                {
                                    // load the FinancialStatement row object and set the value
                                    string strRowIdentifier = (fHasAccountId ? strAccountId : FinancialStatementReportRow.GetNonAccountRowIdentifier(strRowTitle));
                                    // The first row seen for an identifier wins; later rows with
                                    // the same account id or the same non-account title are
                                    // skipped, so their values are not read.
                                    if (!string.IsNullOrEmpty(strRowIdentifier) && !(finstatementreportBal.ContainsRow(strRowIdentifier)))
                                    {
                                        // save the row in the data, using the row identifier and title
                                        pelreFen.IFinancialStatementReportRow finstatementrowAdded = finstatementreportBal.AddRow(strRowIdentifier, strRowTitle, finstatementreportBal.Term, fIsAccountGroupedSum, null, null);
                                        if (finstatementrowAdded != null)
                                        {
                                            // Remembered so grouped rows are resolved once the
                                            // walk has finished.
                                            if (fIsAccountGroupedSum)
                                                fGroupedAccountsRowsAdded = true;

                                            // add the financial value
                                            if (finstatementrowAdded.Data.Length > 0)
                                                finstatementrowAdded.Data[finstatementrowAdded.Data.GetLowerBound(0)] = FinancialStatementReport.DoubleFromString(strFinancialValue);

                                            // if this account row is referring to an actual account (and not a summary of them, as all accounts of a type), 
                                            // load the account from the plugin's collection; if it doesn't exist, don't bother with type/class/subclass info...
                                            if (fHasAccountId)
                                            {
                                                // The title is passed along with the id; if no
                                                // account is found, the row keeps the defaults it
                                                // was added with.
                                                XeroApi.Model.Account xaccFromId = currentPlugin.GetAccountFromAccountId(strAccountId, strRowTitle);
                                                if (xaccFromId != null)
                                                {
                                                    // get the account type from the account; if it's valid, set the account type
                                                    pelreFen.AccountType accountTypeFromXeroAccount = _AccountTypeBsFromXeroAccount(xaccFromId);
                                                    // A NoneOrOther result leaves the row's type as
                                                    // AddRow set it.
                                                    if (accountTypeFromXeroAccount != pelreFen.AccountType.NoneOrOther)
                                                        finstatementrowAdded.AccountType = accountTypeFromXeroAccount;

                                                    // set the class type, and sub class too if class is known
                                                    pelreFen.AccountClass accountClassFromXeroAccount = XeroReport.AccountClassFromXeroClass(xaccFromId.Class);
                                                    finstatementrowAdded.AccountClassType = accountClassFromXeroAccount;
                                                    // The subclass comes only from the section heading,
                                                    // never from the account, and it is applied even
                                                    // when the account's class agrees with the section.
                                                    if (accountsubclKnown != pelreFen.AccountSubClass.NoneOrOther)
                                                        finstatementrowAdded.AccountSubClassType = accountsubclKnown;

                                                    // on the contrary, if the type from the row is known, but its value from the account is not the same,
                                                    // dump the value from the account in favor of the "row-based" value
                                                    if ((accountclKnown != pelreFen.AccountClass.NoneOrOther) && (accountClassFromXeroAccount != accountclKnown))
                                                    {
                                                        switch (accountclKnown)
                                                        {
                                                            case pelreFen.AccountClass.Asset:
                                                                {
                                                                    // if we know the sub class, use it (but verify if it's well known)...
                                                                    if (accountsubclKnown != pelreFen.AccountSubClass.NoneOrOther)
                                                                    {
                                                                        switch (accountsubclKnown)
                                                                        {
                                                                            case pelreFen.AccountSubClass.CurrentAsset:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Asset;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentAsset;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                                                }
                                                                                break;

                                                                            case pelreFen.AccountSubClass.NonCurrentAsset:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Asset;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.NonCurrentAsset;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetBookAssets;
                                                                                }
                                                                                break;

                                                                            default:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Asset;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentAsset;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                                                }
                                                                                break;
                                                                        }
                                                                    }
                                                                    else
                                                                    {
                                                                        // ... dump the account type in favor of the "well known class" if not...
                                                                        finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Asset;
                                                                        finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentAsset;
                                                                        finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                                    }
                                                                }
                                                                break;

                                                            case pelreFen.AccountClass.Liability:
                                                                {
                                                                    // if we know the sub class, use it (but verify if it's well known)...
                                                                    if (accountsubclKnown != pelreFen.AccountSubClass.NoneOrOther)
                                                                    {
                                                                        switch (accountsubclKnown)
                                                                        {
                                                                            case pelreFen.AccountSubClass.CurrentLiability:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Liability;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentLiability;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                                                }
                                                                                break;

                                                                            case pelreFen.AccountSubClass.NonCurrentLiability:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Liability;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.NonCurrentLiability;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherNonCurrentLiabilities;
                                                                                }
                                                                                break;

                                                                            default:
                                                                                {
                                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Liability;
                                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentLiability;
                                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                                                }
                                                                                break;
                                                                        }
                                                                    }
                                                                    else
                                                                    {
                                                                        // ... dump the account type in favor of the "well known class" if not...
                                                                        finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Liability;
                                                                        finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.CurrentLiability;
                                                                        finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                                    }
                                                                }
                                                                break;

                                                            case pelreFen.AccountClass.Equity:
                                                                {
                                                                    finstatementrowAdded.AccountClassType = pelreFen.AccountClass.Equity;
                                                                    finstatementrowAdded.AccountSubClassType = pelreFen.AccountSubClass.Equity;
                                                                    finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetOtherEquity;
                                                                }
                                                                break;

                                                            default:
                                                                break;
                                                        }
                                                    }
                                                }
                                            }
                                            // for a non-account equity row, if the name contains "Total Equity", save it as a subtotal
                                            else if ((accountclKnown == pelreFen.AccountClass.Equity) && (strRowTitle.ToUpper().Contains("Total Equity".ToUpper())))
                                                finstatementrowAdded.AccountType = pelreFen.AccountType.BalanceSheetTotalEquity;
                                        }
                                    }
                                }
                            }
                            break;

                        default:
                            break;
                    }

                    // now, recursively add the rows
                    _LoadBalanceSheetReportRows(currentPlugin, row.Rows, ref finstatementreportBal, ref accountclKnown, ref accountsubclKnown, ref fGroupedAccountsRowsAdded);
                }
            }
        }

        /// <summary>
        /// Fills period periodNumber (1-based) of an existing report from the balance sheet at
        /// dtBalanceSheet. Returns false without any service call when periodNumber is zero or
        /// negative, or the plugin or its repositories are missing. Returns false also when no
        /// report came back. The report must be a FinancialStatementReport, otherwise the cast
        /// throws InvalidCastException.
        /// </summary>
        public static bool FAddBalanceSheetReportData(XeroPlugin currentPlugin, pelreFen.IFinancialStatementReport finstatementreportBal, DateTime dtBalanceSheet, int periodNumber)
        {
            bool fResult = false;

            if ((finstatementreportBal != null) && (periodNumber > 0) && (currentPlugin != null) && (currentPlugin.Repository != null) && (currentPlugin.Repository.Reports != null))
            {
                XeroApi.Model.Report reportBalanceSheet = _RunDynamicReportWrapperBs(currentPlugin.Repository.Reports, dtBalanceSheet);
                if (reportBalanceSheet != null)
                {
                    // here, we have a balance sheet report's base report; let's populate the financial statement report
                    pelreFen.AccountClass accountclKnown = pelreFen.AccountClass.NoneOrOther;
                    pelreFen.AccountSubClass accountsubclKnown = pelreFen.AccountSubClass.NoneOrOther;
                    // Tracks the last row updated or added during the walk, and is handed to
                    // AddRowByAccountType so new rows can be placed relative to it. It starts
                    // null, so a new row found before any known row has no predecessor.
                    pelreFen.IFinancialStatementReportRow finsrrPriorAdded = null;

                    bool fGroupedAccountsRowsAdded = false;
                    _AddBalanceSheetReportDataCore(currentPlugin, reportBalanceSheet.Rows, (FinancialStatementReport)finstatementreportBal, periodNumber, ref accountclKnown, ref accountsubclKnown, ref finsrrPriorAdded, ref fGroupedAccountsRowsAdded);

                    // if a row for the grouped accounts was added, go through all rows and (as much as possible) fill in
                    // the rows that don't have accounts (like "TOTAL DEBTORS" or such)
                    if (fGroupedAccountsRowsAdded)
                        ((FinancialStatementReport)finstatementreportBal).TryToSetGroupedAccountsRowProperties();

                    fResult = true;
                }
            }

            return fResult;
        }

        /// <summary>
        /// Same depth-first walk as _LoadBalanceSheetReportRows, but existing rows are updated in
        /// place rather than skipped. Only account rows of type Row can add new rows. Summary rows
        /// that carry an account id match neither branch and are ignored. Non-account rows are only
        /// updated, never added.
        /// </summary>
        static void _AddBalanceSheetReportDataCore(XeroPlugin currentPlugin, XeroApi.Model.ReportRow[] rgrowReport, FinancialStatementReport finstatementreportBal, int periodNumber, ref pelreFen.AccountClass accountclKnown, ref pelreFen.AccountSubClass accountsubclKnown, ref pelreFen.IFinancialStatementReportRow finsrrPriorAdded, ref bool fGroupedAccountsRowsAdded)
        {
            if ((currentPlugin != null) && (rgrowReport != null) && (finstatementreportBal != null) && (periodNumber > 0) && (rgrowReport.Length > 0))
            {
                for (int i = rgrowReport.GetLowerBound(0); i <= rgrowReport.GetUpperBound(0); i++)
                {
                    XeroApi.Model.ReportRow row = rgrowReport[i];
                    if (row == null)
                        continue;

                    // check the type
                    string strRowType = row.RowType;
                    if (string.IsNullOrEmpty(strRowType))
                        continue;

                    // get the data from the row
                    DynamicReportRowType rrt = DynamicReportRowType.NoneOrOther;
                    string strRowTitle, strFinancialValue, strAccountId;
                    bool fTitleNotNull, fHasCellValues, fHasAccountId, fIsAccountGroupedSum;
                    XeroReport.GetDynamicReportRowData(row, ref rrt, out strRowTitle, out strFinancialValue, out strAccountId, out fTitleNotNull, out fHasCellValues, out fHasAccountId, out fIsAccountGroupedSum);

                    // based on the type of row, set the values
                    switch (rrt)
                    {
                        // A section usually comes with its title, cell values and type; the parent normally
                        // does not (might be added/reviewed later through update support, if need be) -
                        // unless we want to set the balance type (which we will).
                        // Looking through the Xero website, the typical section are:
                        // ASSETS, Bank, Current Assets, Fixed Assets, Non-Current Assets, LIABILITIES,
                        // Current Liabilities, Non-Current Liabilities, EQUITY.
                        // This is the place where we will (try to) determine what type of balance
                        // sheet row we will write (by section).
                        case DynamicReportRowType.Section:
                            {
                                _UpdateKnownAccountTypeTriggers(strRowTitle, ref accountclKnown, ref accountsubclKnown);
                            }
                            break;

                        // we'll support token row (and summary row - since summary rows can refer to accounts)
                        case DynamicReportRowType.Row:
                        case DynamicReportRowType.SummaryRow:
                            {
                                // token rows referring to accounts have title and cell values
                                if (fTitleNotNull && fHasCellValues && (rrt == DynamicReportRowType.Row) && fHasAccountId)
                                {
                                    // check to see if we have a row that can be updated already...
                                    pelreFen.IFinancialStatementReportRow finsrrReplace = finstatementreportBal.GetRow(strAccountId);
                                    if (finsrrReplace != null)
                                    {
                                        // Example: periodNumber 3 writes Data[2]. A period beyond
                                        // the row's length is skipped silently, but the row still
                                        // becomes finsrrPriorAdded.
                                        if ((finsrrReplace.Data.Length > 0) && (periodNumber <= finsrrReplace.Data.Length))
                                        {
                                            // remember that whenever this method is invoked, it's expected a result for previous period
                                            finsrrReplace.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strFinancialValue);
                                        }

                                        // save a reference to the added row
                                        finsrrPriorAdded = finsrrReplace;
                                    }
                                    else
                                    {
                                        // setup a row since it doesn't exist yet, and set the row properties...
                                        pelreFen.AccountType accountTypeFromXeroAccount = pelreFen.AccountType.NoneOrOther;
                                        pelreFen.AccountClass accountClassFromXeroAccount = pelreFen.AccountClass.NoneOrOther;
                                        XeroApi.Model.Account xaccFromId = currentPlugin.GetAccountFromAccountId(strAccountId, strRowTitle);
                                        if (xaccFromId != null)
                                        {
                                            // get the account type from the account (if it's valid it will be overriden later)...
                                            accountTypeFromXeroAccount = _AccountTypeBsFromXeroAccount(xaccFromId);

                                            // set the class type, and sub class too, if class is known
                                            accountClassFromXeroAccount = XeroReport.AccountClassFromXeroClass(xaccFromId.Class);

                                            // on the contrary, if the type from the row is known, but its value from the account is not the same,
                                            // dump the value from the account in favor of the "row-based" value
                                            if ((accountclKnown != pelreFen.AccountClass.NoneOrOther) && (accountClassFromXeroAccount != accountclKnown))
                                            {
                                                switch (accountclKnown)
                                                {
                                                    case pelreFen.AccountClass.Asset:
                                                        {
                                                            // if we know the sub class, use it (but verify if it's well known)...
                                                            if (accountsubclKnown != pelreFen.AccountSubClass.NoneOrOther)
                                                            {
                                                                switch (accountsubclKnown)
                                                                {
                                                                    case pelreFen.AccountSubClass.CurrentAsset:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Asset;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                                        }
                                                                        break;

                                                                    case pelreFen.AccountSubClass.NonCurrentAsset:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Asset;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetBookAssets;
                                                                        }
                                                                        break;

                                                                    default:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Asset;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                                        }
                                                                        break;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // ... dump the account type in favor of the "well known class" if not...
                                                                accountClassFromXeroAccount = pelreFen.AccountClass.Asset;
                                                                accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                                                            }
                                                        }
                                                        break;

                                                    case pelreFen.AccountClass.Liability:
                                                        {
                                                            // if we know the sub class, use it (but verify if it's well known)...
                                                            if (accountsubclKnown != pelreFen.AccountSubClass.NoneOrOther)
                                                            {
                                                                switch (accountsubclKnown)
                                                                {
                                                                    case pelreFen.AccountSubClass.CurrentLiability:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Liability;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                                        }
                                                                        break;

                                                                    case pelreFen.AccountSubClass.NonCurrentLiability:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Liability;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherNonCurrentLiabilities;
                                                                        }
                                                                        break;

                                                                    default:
                                                                        {
                                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Liability;
                                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                                        }
                                                                        break;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // ... dump the account type in favor of the "well known class" if not...
                                                                accountClassFromXeroAccount = pelreFen.AccountClass.Liability;
                                                                accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                                                            }
                                                        }
                                                        break;

                                                    case pelreFen.AccountClass.Equity:
                                                        {
                                                            accountClassFromXeroAccount = pelreFen.AccountClass.Equity;
                                                            accountTypeFromXeroAccount = pelreFen.AccountType.BalanceSheetOtherEquity;
                                                        }
                                                        break;

                                                    default:
                                                        break;
                                                }
                                            }
                                        }

                                        // The value is placed in the periodNumber slot by
                                        // AddRowByAccountType, which may also move
                                        // finsrrPriorAdded to the new row.
                                        finstatementreportBal.AddRowByAccountType(accountTypeFromXeroAccount, accountClassFromXeroAccount, fIsAccountGroupedSum, strAccountId, strRowTitle, strFinancialValue, periodNumber, ref finsrrPriorAdded);

                                        // note the fact that one of the added rows is a sum of all accounts within it
                                        if (fIsAccountGroupedSum)
                                            fGroupedAccountsRowsAdded = true;
                                    }
                                }
                                else if (fTitleNotNull && fHasCellValues && !fHasAccountId)
                                {
                                    // check for rows without accounts - those might be updated by their row title
                                    string strRowIdentifier = FinancialStatementReportRow.GetNonAccountRowIdentifier(strRowTitle);
                                    pelreFen.IFinancialStatementReportRow finsrrReplace = finstatementreportBal.GetRow(strRowIdentifier);
                                    if (finsrrReplace != null)
                                    {
                                        double[] finsrrData = finsrrReplace.Data;
                                        // Data is checked for null here because the row may not
                                        // have been created through this walk.
                                        if ((finsrrData != null) && (finsrrData.Length > 0) && (periodNumber <= finsrrData.Length))
                                        {
                                            // remember that whenever this method is invoked, it's expected a result for previous period
                                            finsrrData[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strFinancialValue);
                                        }

                                        // save a reference to the added row
                                        finsrrPriorAdded = finsrrReplace;
                                    }
                                }
                            }
                            break;

                        default:
                            break;
                    }

                    // now, recursively add the rows
                    _AddBalanceSheetReportDataCore(currentPlugin, row.Rows, finstatementreportBal, periodNumber, ref accountclKnown, ref accountsubclKnown, ref finsrrPriorAdded, ref fGroupedAccountsRowsAdded);
                }
            }
        }

        /// <summary>
        /// A new BalanceSheetReport request is built on every attempt, so no state from a failed
        /// call is reused.
        /// </summary>
        static XeroApi.Model.Report _RunDynamicReportWrapperBs(XeroApi.ReportRepository reprepository, System.DateTime dtTarget)
        {
            XeroApi.Model.Report reportBalanceSheet = null;

            // Up to 30 attempts, 2 seconds apart, so a persistently failing service blocks for
            // about a minute (29 sleeps of 2 s = 58 s) before giving up. Only ApiResponseException
            // is retried; any other exception leaves at once. A call that returns null without
            // throwing also uses up an attempt, and after 30 such results the method returns null
            // rather than throwing.
            for (int nAttempt = 0; (nAttempt < 30) && (reportBalanceSheet == null); nAttempt++)
            {
                // wrap the calls to Xero to separate exceptions handling done earlier vs. what happens within the next blocks
                try
                {
                    XeroApi.Model.Reporting.BalanceSheetReport reportbalsheetTarget = new XeroApi.Model.Reporting.BalanceSheetReport(dtTarget);
                    reportBalanceSheet = reprepository.RunDynamicReport<XeroApi.Model.Reporting.BalanceSheetReport>(reportbalsheetTarget);
                }
                catch (XeroApi.Exceptions.ApiResponseException arex)
                {
                    // if exception occured, retry only a certain amount of times...
                    if (nAttempt == 29)
                    {
                        Trace.WriteLine(arex.Message + ". " + arex.ConsumerResponse.Content);
                        throw new pelreFen.PluginApiResponseException(arex);
                    }
                    else
                        System.Threading.Thread.Sleep(2000);
                }
            }

            return reportBalanceSheet;
        }

        /// <summary>
        /// Maps a section title, compared in upper case, to a class and subclass. Unrecognised or
        /// empty titles leave both values unchanged, so the previous section stays in force.
        /// "ASSETS" and "BANK" default to current assets, and "LIABILITIES" to current liabilities,
        /// until a more specific heading follows.
        /// </summary>
        static void _UpdateKnownAccountTypeTriggers(string strSectionTitle, ref pelreFen.AccountClass accountclKnown, ref pelreFen.AccountSubClass accountsubclKnown)
        {
            if (!string.IsNullOrEmpty(strSectionTitle))
            {
                switch (strSectionTitle.ToUpper())
                {
                    case "ASSETS":
                    case "CURRENT ASSETS":
                    case "BANK":
                        {
                            accountclKnown = pelreFen.AccountClass.Asset;
                            accountsubclKnown = pelreFen.AccountSubClass.CurrentAsset;
                        }
                        break;

                    case "FIXED ASSETS":
                    case "NON-CURRENT ASSETS":
                        {
                            accountclKnown = pelreFen.AccountClass.Asset;
                            accountsubclKnown = pelreFen.AccountSubClass.NonCurrentAsset;
                        }
                        break;

                    case "LIABILITIES":
                    case "CURRENT LIABILITIES":
                        {
                            accountclKnown = pelreFen.AccountClass.Liability;
                            accountsubclKnown = pelreFen.AccountSubClass.CurrentLiability;
                        }
                        break;

                    case "NON-CURRENT LIABILITIES":
                        {
                            accountclKnown = pelreFen.AccountClass.Liability;
                            accountsubclKnown = pelreFen.AccountSubClass.NonCurrentLiability;
                        }
                        break;

                    case "EQUITY":
                        {
                            accountclKnown = pelreFen.AccountClass.Equity;
                            accountsubclKnown = pelreFen.AccountSubClass.Equity;
                        }
                        break;

                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Derives a balance sheet type in three stages, each accepting a result only when the
        /// account's class agrees. SystemAccount is tried first, then Type, then a default by class
        /// alone. Example: Type "CURRENT" on a Liability account matches nothing in the second
        /// stage and ends as BalanceSheetOtherCurrentLiabilities. Returns NoneOrOther only when the class is not
        /// Asset, Liability or Equity.
        /// </summary>
        static pelreFen.AccountType _AccountTypeBsFromXeroAccount(XeroApi.Model.Account xaccSource)
        {
            pelreFen.AccountType accountTypeRes = pelreFen.AccountType.NoneOrOther;

            // first, get the account class...
            pelreFen.AccountClass accountClassActual = XeroReport.AccountClassFromXeroClass(xaccSource.Class);

            // next, let's examine "SystemAccount"...
            if (!string.IsNullOrEmpty(xaccSource.SystemAccount))
            {
                // Matching is case-insensitive. A known system account whose class does not fit
                // its expected class leaves the result unset, and the Type stage is then tried.
                switch (xaccSource.SystemAccount.ToUpper())
                {
                    case "BANKCURRENCYGAIN":        // Gain/Loss on Foreign Currency (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "CREDITORS":               // Accounts Payable (CURRLIAB)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetTradeCreditors;
                        }
                        break;

                    case "DEBTORS":                 // Accounts Receivable (CURRENT)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetTradeDebtors;
                        }
                        break;

                    case "GST":                     // Tracks GST Collected OR Paid depending on GST Settings (CURRLIAB)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetGSTPayable;
                        }
                        break;

                    case "GSTONIMPORTS":            // Tracks GST Charged On Imports (CURRLIAB)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetGSTPayable;
                        }
                        break;

                    case "HISTORICAL":              // Historical Adjustment (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "REALISEDCURRENCYGAIN":    // Realised Currency Gains (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "RETAINEDEARNINGS":         // Retained Earnings (EQUITY)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetRetainedProfitsOpeningBalance;
                        }
                        break;

                    case "ROUNDING":                 // Rounding (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "TRACKINGTRANSFERS":        // Used as part of a Tracking Transfer (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "UNPAIDEXPCLM":             // Unpaid Expense Claims (CURRLIAB)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "UNREALISEDCURRENCYGAIN":   // Unrealised Currency Gains (REVENUE)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        }
                        break;

                    case "WAGEPAYABLES":             // Tracks the total of the pay run (CURRLIAB)
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetEmploymentPayables;
                        }
                        break;

                    default:
                        break;
                }
            }

            // if that didn't work (it fallsthrough how we'd expect), try to map the account
            // based on its types...
            if (accountTypeRes == pelreFen.AccountType.NoneOrOther && !string.IsNullOrEmpty(xaccSource.Type))
            {
                // Profit-and-loss types are accepted here only when the account's class is a
                // balance sheet class, mapping them to generic current asset or liability types.
                switch (xaccSource.Type.ToUpper())
                {
                    case "BANK":                    // BANK - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetCashClosingBalance;
                        }
                        break;

                    case "CURRENT":                 // CURRENT - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        }
                        break;

                    case "CURRLIAB":                // CURRLIAB - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "DEPRECIATN":              // DEPRECIATN - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetBookAssets;
                        }
                        break;

                    case "DIRECTCOSTS":             // DIRECTCOSTS - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "EQUITY":                  // EQUITY - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOrdinaryEquity;
                        }
                        break;

                    case "EXPENSE":                 // EXPENSE - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "FIXED":                   // FIXED - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetBookAssets;
                        }
                        break;

                    case "LIABILITY":               // LIABILITY - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "NONCURRENT":              // NONCURRENT - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetBookAssets;
                        }
                        break;

                    case "OTHERINCOME":             // OTHERINCOME - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        }
                        break;

                    case "OVERHEADS":               // OVERHEADS - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        }
                        break;

                    case "PREPAYMENT":              // PREPAYMENT - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        }
                        break;

                    case "REVENUE":                 // REVENUE - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        }
                        break;

                    case "SALES":                   // SALES - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Asset)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        }
                        break;

                    case "TERMLIAB":                // TERMLIAB - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetOtherNonCurrentLiabilities;
                        }
                        break;

                    case "PAYGLIABILITY":           // PAYGLIABILITY - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetSalariesAndWagesTaxesWithheld;
                        }
                        break;

                    case "SUPERANNUATIONEXPENSE":    // SUPERANNUATIONEXPENSE - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetRetirementContributionsWithheld;
                        }
                        break;

                    case "SUPERANNUATIONLIABILITY":  // SUPERANNUATIONLIABILITY - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetRetirementContributionsWithheld;
                        }
                        break;

                    case "WAGESEXPENSE":             // WAGESEXPENSE - PROFITANDLOSS
                        {
                            if (accountClassActual == pelreFen.AccountClass.Liability)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetEmploymentPayables;
                        }
                        break;

                    case "CURRENTYEAREARNINGS":       // CURRENTYEAREARNINGS - BALANCESHEET
                        {
                            if (accountClassActual == pelreFen.AccountClass.Equity)
                                accountTypeRes = pelreFen.AccountType.BalanceSheetCurrentYearEarnings;
                        }
                        break;

                    default:
                        break;
                }
            }

            // if both systemAccount and AccountType attributes didn't help set anything, set only the class... 
            if (accountTypeRes == pelreFen.AccountType.NoneOrOther)
            {
                switch (accountClassActual)
                {
                    case pelreFen.AccountClass.Asset:
                        accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentAssets;
                        break;

                    case pelreFen.AccountClass.Equity:
                        accountTypeRes = pelreFen.AccountType.BalanceSheetOtherEquity;
                        break;

                    case pelreFen.AccountClass.Liability:
                        accountTypeRes = pelreFen.AccountType.BalanceSheetOtherCurrentLiabilities;
                        break;

                    default:
                        break;
                }
            }

            return accountTypeRes;
        }
        #endregion balance sheet report specific static methods
    }
}
