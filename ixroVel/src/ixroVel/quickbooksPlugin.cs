/*
 * Connects a plugin to QuickBooks Online and produces profit and loss and balance sheet reports
 * through its SDK. A caller first runs CreateConnection to set the app and consumer credentials,
 * and then AuthorizeConnection to pull the access token, secret and realm from ConnectCloud and
 * build one shared ServiceContext for the report and data services. The report methods pass this
 * instance to static QuickbooksProfitAndLossReport and QuickbooksBalanceSheetReport helpers. Those
 * helpers can reach the services, the account cache and the report list through internal members.
 * Reset empties both the report list and the account cache.
 */
using Intuit.Ipp.DataService;
using Intuit.Ipp.Security;
using Intuit.Ipp.ReportService;
using Intuit.Ipp.Data;
using System;
using Intuit.Ipp.Core;
using System.Drawing;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.Serialization;

namespace ixroVel
{
    /// <summary>
    /// Keeps its connection state in instance fields, so each instance holds one QuickBooks company
    /// connection.
    /// </summary>
    public class QuickbooksPlugin : pelreFen.IPlugin
    {
        public string Name
        {
            get
            {
                return _strName;
            }
        }

        public string EndpointUrl
        {
            get
            {
                return _strEndpointUrl;
            }
        }

        public Image Icon
        {
            get
            {
                return Properties.Resources.icon36px;
            }
        }

        // Initiates the connection process.
        public void CreateConnection(string strUserKey, string strLicenceKey, out bool fCodeRequired)
        {
            // Clear out anything and everything.
            Reset();

            // Check required parameters.
            if (string.IsNullOrEmpty(strUserKey) || string.IsNullOrEmpty(strLicenceKey))
            {
                // Reset has already run by this point, so a call with a missing key still leaves
                // the reports and the account cache emptied.
                throw new ArgumentException();
            }
            _strUserKey = strUserKey;
            _strLicenceKey = strLicenceKey;
            fCodeRequired = false;
            // The sandbox branch fills all six credentials locally and makes no cloud call. The
            // other branch sets only the app token and consumer pair, so the access token, secret
            // and realm come from AuthorizeConnection.
            if (_fSandbox)
            {
                _strAppToken = @"YOUR_SANDBOX_APP_TOKEN";
                _strConsumerKey = @"YOUR_SANDBOX_CONSUMER_KEY";
                _strConsumerSecret = @"YOUR_SANDBOX_CONSUMER_SECRET";
                _strAccessToken = @"YOUR_SANDBOX_ACCESS_TOKEN";
                _strAccessTokenSecret = @"YOUR_SANDBOX_ACCESS_TOKEN_SECRET";
                _strRealmId = @"YOUR_SANDBOX_REALM_ID";
            }
            else
            {
                _strAppToken = @"YOUR_APP_TOKEN";
                _strConsumerKey = @"YOUR_CONSUMER_KEY";
                _strConsumerSecret = @"YOUR_CONSUMER_SECRET";
                // The same user key is used later by AuthorizeConnection to fetch the stored Qbo
                // authentication.
                ConnectCloud.Connect(_strUserKey, _strLicenceKey);
            }
        }

        // Completes the connection using the stored cloud authentication.
        public bool AuthorizeConnection(string strVerificationCode)
        {
            bool fConnected = false;

            // Get the current connection settings.
            connectService cloudService = ConnectCloud.FetchAuthentication(ConnectCloud.ServiceName.Qbo, _strUserKey);
            // In both modes, values fetched from ConnectCloud overwrite the access token, secret
            // and realm. If the fetch returns null, the fields keep their earlier values and no
            // services are built.
            if (cloudService != null)
            {
                // We can connect!
                _strAccessToken = cloudService.accesstoken;
                _strAccessTokenSecret = cloudService.accesstokensecret;
                _strRealmId = cloudService.realm;
                fConnected = true;
            }

            // Create the services.
            if (fConnected)
            {
                // Any exception while building the validator, context or services is swallowed and
                // reported as false. If DataService construction throws, QbReportService has
                // already been replaced.
                try
                {
                    OAuthRequestValidator requestValidator = new OAuthRequestValidator
                        (
                        _strAccessToken,
                        _strAccessTokenSecret,
                        _strConsumerKey,
                        _strConsumerSecret
                        );
                    // The app token, consumer key and consumer secret are set only by
                    // CreateConnection, so that call must come first.
                    ServiceContext context = new ServiceContext(_strAppToken, _strRealmId, IntuitServicesType.QBO, requestValidator);
                    if (_fSandbox)
                    {
                        // Make sure we get the sandbox endpoint.
                        context.IppConfiguration.BaseUrl.Qbo = @"https://sandbox-quickbooks.api.intuit.com/";
                    }

                    // Both services share one context, so they use the same realm, endpoint and
                    // credentials.
                    QbReportService = new ReportService(context);
                    QbDataService = new DataService(context);
                    _fAuthorized = true;
                }
                catch (Exception)
                {
                    fConnected = false;
                }
            }
            return fConnected;
        }

        // Set back to initial object state.
        public void Reset()
        {
            // Only reports and cached accounts are cleared here, while credentials, services and
            // _fAuthorized keep their values.
            ClearReports();

            // Reset all the accounts.
            _mapstrqbaccAccounts.Clear();
        }

        /// <summary>
        /// Null until AuthorizeConnection succeeds, and LoadAllAccounts and the report helpers call
        /// through these fields.
        /// </summary>
        internal Intuit.Ipp.ReportService.ReportService QbReportService;
        internal DataService QbDataService;
        private const string _strName = @"QuickBooks Online";
        private bool _fSandbox;
        private string _strAppToken;
        private string _strConsumerKey;
        private string _strConsumerSecret;
        private string _strAccessToken;
        private string _strAccessTokenSecret;
        private string _strRealmId;
        private string _strUserKey;
        private string _strLicenceKey;
        private const string _strEndpointUrl = "https://www.intuit.com/";
        /// <summary>
        /// Set to true only after both services are built, and no shown code sets it back to false.
        /// </summary>
        private bool _fAuthorized;

        // Contains the set of reports.
        public ReadOnlyCollection<pelreFen.IFinancialStatementReport> Reports
        {
            get
            {
                // Wraps the live collection instead of copying it, so reports added or cleared
                // later show through an earlier returned view.
                return new ReadOnlyCollection<pelreFen.IFinancialStatementReport>(_rgfinstatementreport);
            }
        }

        // Permits client to clear out all data.
        public void ClearReports()
        {
            if (_rgfinstatementreport != null)
            {
                _rgfinstatementreport.Clear();
            }
        }
        internal void AddReport(pelreFen.IFinancialStatementReport addFinancialStatementReport)
        {
            // A null report is ignored without error, and a report already present, as judged by
            // Contains, is not added twice.
            if (_rgfinstatementreport != null && addFinancialStatementReport != null)
            {
                // Do not add duplicates.
                if (!_rgfinstatementreport.Contains(addFinancialStatementReport))
                {
                    _rgfinstatementreport.Add(addFinancialStatementReport);
                }
            }
        }

        internal void LoadAllAccounts()
        {
            // Works as a cache: once any account is loaded, later calls skip the service, and only
            // Reset forces a reload.
            if (_mapstrqbaccAccounts.Count == 0)
            {
                Account account = new Account();

                ReadOnlyCollection<Account> qbaccCollection = null;
                int nStart = 1;
                do
                {
                    // Pages 500 at a time with a 1-based start. For 1200 accounts, calls start at
                    // 1, 501 and 1001 and return 500, 500 and 200 rows, so the loop stops. For
                    // exactly 1000, a third call returns 0 rows, which also ends the loop.
                    qbaccCollection = QbDataService.FindAll<Account>(account, nStart, 500);
                    if (qbaccCollection.Count > 0)
                    {
                        foreach (Account qbacc in qbaccCollection)
                        {
                            // A repeated Id makes Dictionary.Add throw. The map keeps the rows
                            // added so far, so it is no longer empty and later calls will not
                            // reload it.
                            _mapstrqbaccAccounts.Add(qbacc.Id, qbacc);
                        }
                        nStart += 500;
                    }
                }
                while (qbaccCollection.Count == 500);
            }
        }
        /// <summary>
        /// Returns null for a null or empty id or for an id not in the cache. It finds nothing
        /// until LoadAllAccounts has filled the map.
        /// </summary>
        internal Account GetAccountFromAccountId(string strAccountId)
        {
            Account qbAccount = null;
            if (!string.IsNullOrEmpty(strAccountId))
            {
                // Is this an ID we recognize?
                _mapstrqbaccAccounts.TryGetValue(strAccountId, out qbAccount);
            }
            return qbAccount;
        }

        public pelreFen.IFinancialStatementReport InitializeProfitAndLossReport(
            pelreFen.Periodicity per, DateTime dtStart, DateTime dtEnd, int termNumber)
        {
            try
            {
                // Only SdkException is wrapped in PluginApiException, and any other exception from
                // the helper reaches the caller unchanged.
                return QuickbooksProfitAndLossReport.InitializeProfitAndLossReport(this, 
                    per, dtStart, dtEnd, termNumber);
            }
            catch (Intuit.Ipp.Exception.SdkException sdkExceptions)
            {
                throw new pelreFen.PluginApiException(sdkExceptions);
            }
        }
        // Adds data to a previously created Profit and Loss report
        public bool AddProfitAndLossReportData(pelreFen.IFinancialStatementReport finstatementreportPnL, DateTime dtPeriodStart, DateTime dtPeriodEnd, int periodNumber)
        {
            try
            {
                // The report argument is expected to come from InitializeProfitAndLossReport. Its
                // result is passed back as returned.
                return QuickbooksProfitAndLossReport.FAddProfitAndLossReportData(this,
                    finstatementreportPnL, dtPeriodStart, dtPeriodEnd, periodNumber);
            }
            catch (Intuit.Ipp.Exception.SdkException sdkExceptions)
            {
                throw new pelreFen.PluginApiException(sdkExceptions);
            }

        }
        // Initializes a new balance sheet report.
        public pelreFen.IFinancialStatementReport InitializeBalanceSheetReport(
            pelreFen.Periodicity per, DateTime dtBalanceSheet, int termNumber)
        {
            try
            {
                // Same wrapping as the profit and loss methods, for a single balance sheet date.
                return QuickbooksBalanceSheetReport.InitializeBalanceSheetReport(this,
                    per, dtBalanceSheet, termNumber);
            }
            catch (Intuit.Ipp.Exception.SdkException sdkExceptions)
            {
                throw new pelreFen.PluginApiException(sdkExceptions);
            }
        }
        // Adds data to a previously created Balance Sheet report.
        public bool AddBalanceSheetReportData(pelreFen.IFinancialStatementReport finstatementreportBal, DateTime dtBalanceSheet, int periodNumber)
        {
            try
            {
                // Adds one more dated column of balances to a report built by
                // InitializeBalanceSheetReport.
                return QuickbooksBalanceSheetReport.FAddBalanceSheetReportData(this,
                    finstatementreportBal, dtBalanceSheet, periodNumber);
            }
            catch (Intuit.Ipp.Exception.SdkException sdkExceptions)
            {
                throw new pelreFen.PluginApiException(sdkExceptions);
            }
        }
        // Accounts by their ID.
        private readonly Dictionary<string, Account> _mapstrqbaccAccounts = new Dictionary<string, Account>();
        /// <summary>
        /// Created once and never replaced, so ClearReports and AddReport always find a collection.
        /// </summary>
        private readonly Collection<pelreFen.IFinancialStatementReport> _rgfinstatementreport = new Collection<pelreFen.IFinancialStatementReport>();
    }
}
