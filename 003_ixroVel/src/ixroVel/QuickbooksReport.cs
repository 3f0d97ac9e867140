using System;
using System.Collections.Generic;
using System.Linq;
using Intuit.Ipp.Data;
using Intuit.Ipp.ReportService;
using pelreFen;

namespace ixroVel
{
    internal class QuickbooksReport
    {
        /// <summary>
        /// Runs the named report for dtStart through dtEnd on the plugin's report service and
        /// returns the raw report.
        /// </summary>
        protected static Report RunReport(QuickbooksPlugin currentPlugin, string strReportName, DateTime dtStart, DateTime dtEnd)
        {
            Report reportCustomerIncomeDetailReport = null;

            if (currentPlugin != null && currentPlugin.QbReportService != null)
            {
                // The dates are formatted without zero padding, so single-digit months and days
                // appear as one digit. They are stored on the plugin's shared report service and
                // stay in effect for any later report run through it.
                currentPlugin.QbReportService.start_date = dtStart.ToString("yyyy-M-d");
                currentPlugin.QbReportService.end_date = dtEnd.ToString("yyyy-M-d");
                // Returns null when there is no plugin or report service, and callers must allow
                // for that. Any exception from ExecuteReport propagates to the caller.
                reportCustomerIncomeDetailReport = currentPlugin.QbReportService.ExecuteReport(strReportName);
            }

            return reportCustomerIncomeDetailReport;
        }
        /// <summary>
        /// Recursively copies report rows into one period of finstatementreportTarget. Existing
        /// rows, found by account id or heading identifier, get their period value overwritten.
        /// Missing rows are added, with their class and type taken from the account's
        /// classification and subtype. Nothing happens for a null plugin, rows or target, an empty
        /// row array, or a periodNumber below 1.
        /// </summary>
        protected static void AddReportDataCore(QuickbooksPlugin currentPlugin,
            Intuit.Ipp.Data.Row[] rgrowReport,
            FinancialStatementReport finstatementreportTarget,
            bool fBalanceSheet,
            int periodNumber,
            ref IFinancialStatementReportRow finsrrPriorAdded)
        {
            // periodNumber is 1-based. Zero or a negative value makes the call a no-op.
            if (currentPlugin != null && rgrowReport != null && finstatementreportTarget != null &&
                    periodNumber > 0 && rgrowReport.Length > 0)
            {
                // The bounds are taken from the array itself, so a non-zero lower bound is still
                // walked in full.
                for (int i = rgrowReport.GetLowerBound(0); i <= rgrowReport.GetUpperBound(0); i++)
                {
                    Intuit.Ipp.Data.Row row = rgrowReport[i];
                    // Null entries in the row array are skipped without stopping the loop.
                    if (row != null)
                    {
                        DynamicReportRowType reportRowType;
                        string strTitleOrHeading;
                        string strData;
                        string strAccountId;
                        bool fTitleOrHeadingFound;
                        bool fDataFound;
                        bool fAccountIdFound;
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
                        IFinancialStatementReportRow finsrTarget1;
                        IFinancialStatementReportRow finsrTarget2;
                        switch (reportRowType)
                        {
                            case DynamicReportRowType.Section:
                                if (fTitleOrHeadingFound)
                                {
                                    if (fDataFound)
                                    {
                                        // Section totals usually carry no account id. In that case
                                        // the identifier comes from the heading text, so two
                                        // sections with the same heading map to the same row.
                                        strRowIdentifier = fAccountIdFound ? strAccountId : FinancialStatementReportRow.GetNonAccountRowIdentifier(strTitleOrHeading);
                                        finsrTarget = finstatementreportTarget.GetRow(strRowIdentifier);
                                        if (finsrTarget != null)
                                        {
                                            // The Length > 0 test is implied by periodNumber <=
                                            // Length together with periodNumber > 0 from the entry
                                            // check.
                                            if (finsrTarget.Data.Length > 0 && periodNumber <= finsrTarget.Data.Length)
                                            {
                                                // periodNumber is 1-based, so period 1 goes to
                                                // Data[0]. If periodNumber is larger than the array,
                                                // the value is dropped, but the row still becomes
                                                // finsrrPriorAdded.
                                                finsrTarget.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strData);
                                            }
                                            // finsrrPriorAdded is updated even when no value was
                                            // written. It tracks the most recently matched or
                                            // added row, not the most recently filled one.
                                            finsrrPriorAdded = finsrTarget;
                                        }
                                        else
                                        {
                                            // A new section row uses the target report's own term.
                                            // For a heading-derived identifier there is no account
                                            // lookup, so class and type come only from AddRow and
                                            // the text tests below.
                                            finsrTarget1 = finstatementreportTarget.AddRow(strRowIdentifier, strTitleOrHeading, finstatementreportTarget.Term);
                                            if (finsrTarget1 != null)
                                            {
                                                if (finsrTarget1.Data.Length > 0)
                                                {
                                                    // A newly added row gets the value in its lowest
                                                    // slot, whatever periodNumber is. Only a row that
                                                    // already exists is written at periodNumber - 1.
                                                    finsrTarget1.Data[finsrTarget1.Data.GetLowerBound(0)] = FinancialStatementReport.DoubleFromString(strData);
                                                }
                                                if (fBalanceSheet)
                                                {
                                                    // These are case-sensitive substring tests on the
                                                    // display text. A heading worded differently, or in
                                                    // another language, will not be marked as the equity
                                                    // control row.
                                                    if (strTitleOrHeading.Contains("Total Equity") ||
                                                        strTitleOrHeading.Contains("Total shareholders' equity"))
                                                    {
                                                        finsrTarget1.AccountType = AccountType.ABSCLASSREPORT_CONTROL;
                                                    }
                                                }
                                                else
                                                {
                                                    // This is the same text-based test as for the
                                                    // balance sheet. Only the first time a row is added
                                                    // is it marked as net income; an existing row keeps
                                                    // its type.
                                                    if (strTitleOrHeading.Contains("Net Income") ||
                                                        strTitleOrHeading.Contains("Net Earnings"))
                                                    {
                                                        finsrTarget1.AccountType = AccountType.INCOMESTATEMENTREPORT_NET_INCOME;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                break;

                            case DynamicReportRowType.Row:
                                if (fTitleOrHeadingFound)
                                {
                                    if (fDataFound)
                                    {
                                        if (fAccountIdFound)
                                        {
                                            // Data rows are matched only by account id. A data row
                                            // without an id never reaches this point and is
                                            // dropped, even when it has a title and an amount.
                                            finsrTarget2 = finstatementreportTarget.GetRow(strAccountId);
                                            if (finsrTarget2 != null)
                                            {
                                                if (finsrTarget2.Data.Length > 0 && periodNumber <= finsrTarget2.Data.Length)
                                                {
                                                    finsrTarget2.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString(strData);
                                                }
                                                finsrrPriorAdded = finsrTarget2;
                                            }
                                            else
                                            {
                                                // If the account cannot be resolved from its id, the
                                                // row is skipped entirely and finsrrPriorAdded keeps
                                                // its previous value.
                                                Account accParent = currentPlugin.GetAccountFromAccountId(strAccountId);
                                                if (accParent != null)
                                                {
                                                    // This throws for a classification that has no
                                                    // mapping. Nothing here catches it, so one unmapped
                                                    // account stops the whole copy partway through.
                                                    AccountClass accclass1 = _AccountClassFromQbClassification(accParent.Classification);
                                                    AccountSubClass accountsubclassTarget;
                                                    AccountType accounttypeTarget;
                                                    _AccountSubClassAndTypeFromQbAccount(accParent, out accountsubclassTarget, out accounttypeTarget);
                                                    finstatementreportTarget.AddRowByAccountType(accounttypeTarget, accclass1, false, strAccountId, strTitleOrHeading, strData, periodNumber, ref finsrrPriorAdded);
                                                    // This assumes AddRowByAccountType has set
                                                    // finsrrPriorAdded to the row it just created. The
                                                    // subclass is set on that reference, not on a row
                                                    // looked up by account id.
                                                    finsrrPriorAdded.AccountSubClassType = accountsubclassTarget;
                                                }
                                            }
                                        }
                                    }
                                }
                                break;
                        }

                        // Nested Rows are walked only after this row's own values are stored. That
                        // way a parent heading or account is in the target report before its
                        // children. finsrrPriorAdded is passed down by reference, so the recursion
                        // continues from whichever row was last stored or added at any depth.
                        object[] rgobjectAnyObjects = row.AnyIntuitObjects as object[];

                        if (rgobjectAnyObjects != null)
                        {
                            foreach (object oScan in rgobjectAnyObjects)
                            {
                                // This is an exact type comparison, so an object of a type derived
                                // from Rows would not be descended into. Any other objects in the
                                // array, such as Header, Summary or ColData, are skipped here
                                // because GetDynamicReportRowData has already read them.
                                if (oScan.GetType() == typeof(Intuit.Ipp.Data.Rows))
                                {
                                    Intuit.Ipp.Data.Rows rows = oScan as Intuit.Ipp.Data.Rows;
                                    if (rows.Row != null && rows.Row.Length > 0)
                                    {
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
        /// Pulls the title, amount and account id out of one report row and reports through the
        /// flags which of them were non-empty. All outputs start empty or false, so a row of an
        /// unhandled shape returns with every flag false. For one-column rows in the shareholders'
        /// equity group, the row type is changed from Row to Section.
        /// </summary>
        protected static void GetDynamicReportRowData(Intuit.Ipp.Data.Row reportRow, out DynamicReportRowType reportrowtRow,
            out string strTitleOrHeading, out string strData, out string strAccountId,
            out bool fTitleOrHeadingFound, out bool fDataFound, out bool fAccountIdFound)
        {
            strTitleOrHeading = string.Empty;
            strData = string.Empty;
            strAccountId = string.Empty;
            fTitleOrHeadingFound = false;
            fDataFound = false;
            fAccountIdFound = false;

            // Row types other than Data and Section become NoneOrOther, and both the switch here
            // and the caller ignore them.
            reportrowtRow = _GetReportRowType(reportRow.type);
            switch (reportrowtRow)
            {
                case DynamicReportRowType.Section:
                    // A section with no group set yields no title or data, so it adds no row. Its
                    // nested rows are still walked by AddReportDataCore.
                    if (reportRow.group != null)
                    {
                        Intuit.Ipp.Data.Summary summary;
                        Intuit.Ipp.Data.Header header;
                        object[] rgobjectAnyIntuitObjects = reportRow.AnyIntuitObjects as object[];
                        if (rgobjectAnyIntuitObjects != null)
                        {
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
                                    // Only the first Header is read. A Header with no ColData
                                    // still stops the scan and leaves the title unset.
                                    break;
                                }
                            }

                            // A section whose objects are just one Summary is a total-only
                            // section, and the Summary supplies both title and amount, replacing
                            // any Header title read above. Sections with more objects produce an
                            // amount only for the two equity groups below.
                            if (rgobjectAnyIntuitObjects.Length == 1)
                            {
                                object oIntuitRow = rgobjectAnyIntuitObjects[0];
                                summary = oIntuitRow as Intuit.Ipp.Data.Summary;
                                if (summary != null)
                                {
                                    // A two-column summary is title plus amount. A one-column
                                    // summary has a title only and is recorded as zero, so the row
                                    // still appears in the report.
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
                                        // This is the placeholder amount for a title-only total.
                                        // The caller parses it with DoubleFromString like any
                                        // other amount.
                                        strData = "0.00";
                                        fDataFound = true;
                                    }
                                }
                            }
                            else if (reportRow.group == "Equity" || reportRow.group == "TotalShareHoldersEquityNode")
                            {
                                // The first two-column Summary among exactly three objects
                                // supplies the equity total. With any other object count, nothing
                                // is extracted.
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

                case DynamicReportRowType.Row:
                    object[] rgobjectAnyIntuitObjects2 = reportRow.AnyIntuitObjects as object[];
                    if (rgobjectAnyIntuitObjects2 != null)
                    {
                        foreach (object oInt in rgobjectAnyIntuitObjects2)
                        {
                            Intuit.Ipp.Data.ColData[] rgobjectCols = oInt as Intuit.Ipp.Data.ColData[];
                            if (rgobjectCols != null)
                            {
                                // Only the first ColData array in the row is considered. Column 0
                                // gives both the display title and the account id, and column 1
                                // gives the amount.
                                if (rgobjectCols.Length == 2)
                                {
                                    strTitleOrHeading = rgobjectCols[0].value;
                                    fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                    strAccountId = rgobjectCols[0].id;
                                    fAccountIdFound = !string.IsNullOrEmpty(strAccountId);
                                    strData = rgobjectCols[1].value;
                                    fDataFound = !string.IsNullOrEmpty(strData);
                                    // Returning here keeps reportrowtRow as Row. The caller then
                                    // treats the row as an account line keyed by its id.
                                    return;
                                }
                                else if (rgobjectCols.Length == 1)
                                {
                                    if (reportRow.group != null && reportRow.group == "TotalShareHoldersEquityNode")
                                    {
                                        strTitleOrHeading = rgobjectCols[0].value;
                                        fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
                                        strData = "0.00";
                                        fDataFound = true;
                                        // The row is relabelled as a Section so AddReportDataCore
                                        // files it under a heading-derived identifier rather than
                                        // an account id, the same way as a total line. Its amount
                                        // is fixed at "0.00" because this one-column row carries
                                        // only a title.
                                        reportrowtRow = DynamicReportRowType.Section; // convert to a section type to process as such
                                        return;
                                    }
                                }
                                // The break comes after the first ColData array of any length, so
                                // a row whose first array has three or more columns yields
                                // nothing.
                                break;
                            }
                        }

                        break;
                    }

                    break;
            }
        }
        /// <summary>
        /// Maps the service's row type to the host's. Anything other than Data or Section becomes
        /// NoneOrOther.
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
        /// the AccountType switch. Income and expense entries use ACCSUBCLASS_NONE because the host
        /// subclasses here cover only balance sheet groups. Adding a duplicate key would throw when
        /// the type initialises and make the whole class unusable.
        /// </summary>
        private static readonly Dictionary<string, AccInfo> _vmapQbSubTypeToAccInfo =
            new Dictionary<string, AccInfo>
            {
                { "CashOnHand", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },
                { "Checking", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },
                { "MoneyMarket", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },
                { "RentsHeldInTrust", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },
                { "Savings", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },
                { "TrustAccounts", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_BANK) },

                { "AllowanceForBadDebts", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "DevelopmentCosts", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "EmployeeCashAdvances", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "OtherCurrentAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },

                { "Inventory", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_ACCOUNTINGRULESPROVIDER_OR_INVENTORYASSET) },

                { "Investment_MortgageRealEstateLoans", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "Investment_Other", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "Investment_TaxExemptSecurities", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "Investment_USGovernmentObligations", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },

                { "LoansToOfficers", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "LoansToOthers", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "LoansToStockholders", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                
                { "PrepaidExpenses", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "Retainage", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },
                { "UndepositedFunds", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_OCASSET) },

                { "AccumulatedDepletion", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "AccumulatedDepreciation", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "DepletableAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },

                { "FurnitureAndFixtures", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "Land", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "LeaseholdImprovements", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "OtherFixedAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },

                { "AccumulatedAmortization", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_AST) },
                { "Buildings", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "IntangibleAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_AST) },

                { "MachineryAndEquipment", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },
                { "Vehicles", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_FIXASSET) },

                { "LeaseBuyout", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_OASSET) },
                { "OtherLongTermAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_OASSET) },
                { "SecurityDeposits", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_OASSET) },

                { "AccumulatedAmortizationOfOtherAssets", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_AST) },
                { "Goodwill", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_AST) },
                { "Licenses", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_AST) },
                { "OrganizationalCosts", new AccInfo(AccountSubClass.ACCSUBCLASS_FIXED_ASSET, AccountType.ABSCLASSREPORT_OASSET) },

                { "AccountsReceivable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_ASSET, AccountType.ABSCLASSREPORT_ARACCT) },

                { "OpeningBalanceEquity", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_OWNSEQUITY) },
                { "PartnersEquity", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },
                { "RetainedEarnings", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_RETAINEDEARN) },

                { "AccumulatedAdjustment", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_RETAINEDEARN) },

                { "OwnersEquity", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_OWNSEQUITY) },
                { "PaidInCapitalOrSurplus", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },
                { "PartnerContributions", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },
                { "PartnerDistributions", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },
                { "PreferredStock", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },

                { "CommonStock", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_OWNSEQUITY) },
                { "TreasuryStock", new AccInfo(AccountSubClass.ACCSUBCLASS_EQUITY, AccountType.ABSCLASSREPORT_PAIDINCAPITAL) },

                { "AdvertisingPromotional", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "BadDebts", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "BankCharges", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "CharitableContributions", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "Entertainment", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "EntertainmentMeals", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "EquipmentRental", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "GlobalTaxExpense", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_TAXES) },
                { "Insurance", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },

                { "InterestPaid", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_ITEXP) },

                { "LegalProfessionalFees", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "OfficeGeneralAdministrativeExpenses", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "OtherMiscellaneousServiceCost", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "PromotionalMeals", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "RentOrLeaseOfBuildings", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "RepairMaintenance", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "ShippingFreightDelivery", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "SuppliesMaterials", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "Travel", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "TravelMeals", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "Utilities", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "Auto", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "CostOfLabor", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "DuesSubscriptions", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },
                { "PayrollExpenses", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_EXPENSE) },

                { "TaxesPaid", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_TAXES) },

                { "Depreciation", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_DEPRECIATIONEXPENSE) },

                { "ExchangeGainOrLoss", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_OTH) },
                { "OtherMiscellaneousExpense", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_OTH) },
                { "PenaltiesSettlements", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_OTH) },

                { "Amortization", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_AMT) },

                { "EquipmentRentalCos", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_COS) },
                { "OtherCostsOfServiceCos", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_COS) },
                { "ShippingFreightDeliveryCos", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_COS) },
                { "SuppliesMaterialsCogs", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_COS) },
                { "CostOfLaborCos", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_COS) },

                { "AccountsPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_ACCTPAYABLE) },
                { "CreditCard", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_ACCTPAYABLE) },

                { "NotesPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_LONG_TERM_LIABILITY, AccountType.ABSCLASSREPORT_LOANPAYABLE) },
                { "OtherLongTermLiabilities", new AccInfo(AccountSubClass.ACCSUBCLASS_LONG_TERM_LIABILITY, AccountType.ABSCLASSREPORT_OTHERLONGTERMLIAB) },
                { "ShareholderNotesPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_LONG_TERM_LIABILITY, AccountType.ABSCLASSREPORT_OTHERLONGTERMLIAB) },

                { "DirectDepositPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },
                { "LineOfCredit", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },
                { "LoanPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_LONG_TERM_LIABILITY, AccountType.ABSCLASSREPORT_LOANPAYABLE) },

                { "GlobalTaxPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OTHERCURRENTLIAB) },
                { "GlobalTaxSuspense", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OTHERCURRENTLIAB) },

                { "OtherCurrentLiabilities", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },
                { "PayrollClearing", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_PAYROLLLIAB) },
                { "PayrollTaxPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_PAYROLLLIAB) },
                { "PrepaidExpensesPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },
                { "RentsInTrustLiability", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },
                { "TrustAccountsLiabilities", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OCLIAB) },

                { "FederalIncomeTaxPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OTHERCURRENTLIAB) },
                { "InsurancePayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_ACCTPAYABLE) },

                { "SalesTaxPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_SALESTAXPAYABLE) },

                { "StateLocalIncomeTaxPayable", new AccInfo(AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY, AccountType.ABSCLASSREPORT_OTHERCURRENTLIAB) },

                { "NonProfitIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INC) },
                { "OtherPrimaryIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INC) },
                { "SalesOfProductIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INC) },
                { "ServiceFeeIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INC) },
                { "DiscountsRefundsGiven", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INC) },

                { "DividendIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INTEXPSREPORT_OTHERMISCINCOME) },

                { "InterestEarned", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INTEXPSREPORT_INTINCOME) },

                { "OtherInvestmentIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INTEXPSREPORT_OTHERMISCINCOME) },
                { "OtherMiscellaneousIncome", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INTEXPSREPORT_OTHERMISCINCOME) },
                { "TaxExemptInterest", new AccInfo(AccountSubClass.ACCSUBCLASS_NONE, AccountType.ABSCLASSREPORT_INTEXPSREPORT_OTHERMISCINCOME) }
            };

        /// <summary>
        /// Pairs a subclass with an account type for one subtype entry. The fields are readonly, so
        /// entries in the map cannot change after initialisation.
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
        /// Maps the account classification to the host account class. Any classification not listed
        /// throws ArgumentException rather than falling back to a default.
        /// </summary>
        private static AccountClass _AccountClassFromQbClassification(AccountClassificationEnum qbclass)
        {
            AccountClass accresult;

            switch (qbclass)
            {
                case AccountClassificationEnum.Asset:
                    accresult = AccountClass.ACCCLASS_ASSET;
                    break;

                case AccountClassificationEnum.Liability:
                    accresult = AccountClass.ACCCLASS_LIABILITY;
                    break;

                case AccountClassificationEnum.Equity:
                    accresult = AccountClass.ACCCLASS_EQUITY;
                    break;

                case AccountClassificationEnum.Revenue:
                    accresult = AccountClass.ACCCLASS_REVENUE;
                    break;

                case AccountClassificationEnum.Expense:
                    accresult = AccountClass.ACCCLASS_EXPENSE;
                    break;

                default:
                    throw new System.ArgumentException("Missing mapping for AccountClassificationEnum!");
            }

            return accresult;
        }
        /// <summary>
        /// The subtype map takes priority. The account type is used only when the subtype is empty
        /// or not in the map.
        /// </summary>
        private static void _AccountSubClassAndTypeFromQbAccount(Account qbaccSource, out AccountSubClass accountsubclRow, out AccountType accRow)
        {
            // ContainsKey is tested before indexing, so a subtype that is not mapped never raises
            // KeyNotFoundException.
            if (!string.IsNullOrEmpty(qbaccSource.AccountSubType) &&
                _vmapQbSubTypeToAccInfo.ContainsKey(qbaccSource.AccountSubType))
            {
                AccInfo accinfo = _vmapQbSubTypeToAccInfo[qbaccSource.AccountSubType];
                accountsubclRow = accinfo.AccountSubCl;
                accRow = accinfo.Acc;
            }
            else
            {
                // This is the fallback when the subtype is unknown. It gives a coarser mapping per
                // account type, for example Equity always maps to paid-in capital here.
                switch (qbaccSource.AccountType)
                {
                    case AccountTypeEnum.Income:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_INC;
                        break;

                    case AccountTypeEnum.CostofGoodsSold:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_COS;
                        break;

                    case AccountTypeEnum.Expense:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_EXPENSE;
                        break;

                    case AccountTypeEnum.OtherExpense:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_OTH;
                        break;

                    case AccountTypeEnum.OtherIncome:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_INTEXPSREPORT_OTHERMISCINCOME;
                        break;

                    case AccountTypeEnum.Bank:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_ASSET;
                        accRow = AccountType.ABSCLASSREPORT_BANK;
                        break;

                    case AccountTypeEnum.AccountsReceivable:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_ASSET;
                        accRow = AccountType.ABSCLASSREPORT_ARACCT;
                        break;

                    case AccountTypeEnum.Equity:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_EQUITY;
                        accRow = AccountType.ABSCLASSREPORT_PAIDINCAPITAL;
                        break;

                    case AccountTypeEnum.AccountsPayable:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY;
                        accRow = AccountType.ABSCLASSREPORT_ACCTPAYABLE;
                        break;

                    case AccountTypeEnum.CreditCard:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY;
                        accRow = AccountType.ABSCLASSREPORT_ACCTPAYABLE;
                        break;

                    case AccountTypeEnum.OtherAsset:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_FIXED_ASSET;
                        accRow = AccountType.ABSCLASSREPORT_OASSET;
                        break;

                    case AccountTypeEnum.FixedAsset:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_FIXED_ASSET;
                        accRow = AccountType.ABSCLASSREPORT_FIXASSET;
                        break;

                    case AccountTypeEnum.OtherCurrentLiability:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_LIABILITY;
                        accRow = AccountType.ABSCLASSREPORT_OCLIAB;
                        break;

                    case AccountTypeEnum.OtherCurrentAsset:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_CURRENT_ASSET;
                        accRow = AccountType.ABSCLASSREPORT_OCASSET;
                        break;

                    case AccountTypeEnum.LongTermLiability:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_LONG_TERM_LIABILITY;
                        accRow = AccountType.ABSCLASSREPORT_OTHERLONGTERMLIAB;
                        break;
                    // Non-posting accounts get no subclass and no specific type rather than an
                    // error.
                    case AccountTypeEnum.NonPosting:
                        accountsubclRow = AccountSubClass.ACCSUBCLASS_NONE;
                        accRow = AccountType.ABSCLASSREPORT_NONE;
                        break;
                    default:
                        // An account type missing from this switch throws a plain Exception, which
                        // aborts the report copy in the same way as an unmapped classification.
                        throw new Exception("Missing mapping for AccountTypeEnum!");
                }
            }
        }

    }
}
