using pelreFen;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using ixroVel.Properties;

using DevDefined.OAuth.Storage.Basic; // AccessToken, InMemoryTokenRepository
using DevDefined.OAuth.Framework; // IToken
using XeroApi.OAuth; // XeroApiPublicSession
using XeroApi; // Repository
using XeroApi.Model; // Organisation, ApiException
using DevDefined.OAuth.Consumer; // IOAuthSession
using DevDefined.OAuth.Logging; // DebugMessageLogger


namespace ixroVel
{
	public class XeroPlugin : IPlugin
	{
		#region Plugin Properties
		/// <summary>
		/// The Plugin's Name, e.g., "My X Plugin"
		/// </summary>
		public string Name
		{
			get { return _strName; }
		}
		/// <summary>
		/// The Plugin's Data Endpoint Web Address (URL), e.g., "https://www.example.com/"
		/// </summary>
		public string EndpointUrl
		{
			get { return _strEndpointUrl; }
		}
		/// <summary>
		/// The Plugin's SYRINOR Icon
		/// </summary>
		public Image Icon
		{
			get { return Resources.icon36px; }
		}
		#endregion

		#region IPlugin Methods
		/// <summary>
		/// Request a Set of OAuth Credentials from the user and set up the Repository
		/// </summary>
		/// <param name="strUserKey"></param>
		/// <param name="strLicenceKey"></param>
		public void CreateConnection(string strUserKey, string strLicenceKey, out bool fCodeRequired)
		{
			// Clear out any existing credentials
			Reset();

			// Create the session and get a request token
			if (_CreateNewSession() != null &&
				_GetRequestToken() != null)
			{
				// Send the user to Xero's website to give us authorisation/verification code
				_GetUserAuthorisation();
			}
			// Set true whether or not the browser opened, so the host always asks for a
			// verification code.
			fCodeRequired = true;
		}
		/// <summary>
		/// Attempts to authorize a connection, culminating in a repository being able to make Xero API calls
		/// </summary>
		/// <param name="strVerificationCode"></param>
		/// <returns></returns>
		public bool AuthorizeConnection(string strVerificationCode)
		{
			// Without a session from CreateConnection there is no request token to exchange. A
			// failed exchange leaves Repository null.
			if (_consumerSession == null ||
				_RequestAccessToken(strVerificationCode) == null)
			{
				return false;
			}
			
			// Build the repository : ready to start making API calls
			this.Repository = new Repository(_consumerSession);
			
			return true;
		}
		/// <summary>
		/// Resets to the state before any XeroPlugin OAuth credentials/AccessTokens would be entered
		/// </summary>
		public void Reset()
		{
			// Reports and cached accounts are cleared too, so data from one organisation is never
			// mixed with another's after signing in again.
			this.ClearReports();
			_mapStringAccounts.Clear();
			_accessToken = null;
			_strVerificationCode = string.Empty;
			_tokenRequest = null;
			_consumerSession = null;
			this.Repository = null;
		}
		#endregion

		#region IPlugin Report Properties
		/// <value>
		/// Should return only the list of Reports added via AddReport()
		/// </value>
		public ReadOnlyCollection<IFinancialStatementReport> Reports
		{
			get { return new ReadOnlyCollection<IFinancialStatementReport>(_rgfinstatementreport); }
		}
		/// <value>
		/// Resets / clears/ removes all Reports currently added via AddReport()
		/// </value>
		public void ClearReports()
		{
			if (_rgfinstatementreport != null)
			{
				_rgfinstatementreport.Clear();
			}
		}
		/// <summary>
		/// Adds a Financial Statement Report to Plugin's Reports list.
		/// </summary>
		/// <param name="addFinancialStatementReport"></param>
		internal void AddReport(IFinancialStatementReport addFinancialStatementReport)
		{
			if (_rgfinstatementreport != null && addFinancialStatementReport != null &&
				!_rgfinstatementreport.Contains(addFinancialStatementReport))
				_rgfinstatementreport.Add(addFinancialStatementReport);
		}
		#endregion

		#region IPluginImp Reporting Methods
		/// <summary>
		/// Loads Accounts via Repository.Accounts / string (Xero calls accounts AccountID) and stores them in dictionary keyed by AccountID.
		/// </summary>
		internal void LoadAllAccounts()
		{
			// Loads at most once per connection. Reset empties the map and so forces a reload.
			// When an AccountID appears twice, the first account is kept.
			if (_mapStringAccounts.Count == 0 && Repository != null && Repository.Accounts != null)
			{
				foreach (Account account in this.Repository.Accounts)
				{
					if (!_mapStringAccounts.ContainsKey(account.AccountID.ToString()))
					{
						_mapStringAccounts.Add(account.AccountID.ToString(), account);
					}
				}
			}
		}
		/// <summary>
		/// Looks up the requested Account by AccountId in _mapStringAccounts
		/// </summary>
		/// <param name="strAccountId"></param>
		/// <returns></returns>
		internal Account GetAccountFromAccountId(string strAccountId, string strRowHeading)
		{
			Account acc = null;
			if (!string.IsNullOrEmpty(strAccountId))
			{
				// The current-year-earnings row has no real account, so an Equity account is built
				// for it on each lookup. Both the id and the heading must match, compared
				// case-insensitively.
				if (!_mapStringAccounts.TryGetValue(strAccountId, out acc))
				{
					if (string.Equals(strAccountId, _strCurrentYearEarningsAccountId, StringComparison.CurrentCultureIgnoreCase) &&
						!string.IsNullOrEmpty(strRowHeading) &&
						string.Equals(strRowHeading, _strCurrentYearEarningsHeading, StringComparison.CurrentCultureIgnoreCase))
					{
						#region Create CurrenYearEarnings Account
						acc = new Account();
						acc.AccountID = new Guid(_strCurrentYearEarningsAccountId);
						acc.Code = String.Empty;
						acc.Name = _strCurrentYearEarningsHeading;
						acc.Status = String.Empty;
						acc.Type = "CURRENTYEAREARNINGS";
						acc.TaxType = String.Empty;
						acc.Class = XeroReport.XeroClassFromAccountClass(AccountClass.Equity);
						acc.CurrencyCode = string.Empty;
						acc.ReportingCode = string.Empty;
						acc.ReportingCodeName = string.Empty;
						acc.SystemAccount = string.Empty;
						#endregion
					}
				}
			}
			return acc;
		}
		/// <summary>
		/// Initializes and returns a Profit and Loss Report from the Plugin.
		/// </summary>
		/// <param name="per"></param>
		/// <param name="dtStart"></param>
		/// <param name="dtEnd"></param>
		/// <param name="termNumber"></param>
		public IFinancialStatementReport InitializeProfitAndLossReport(Periodicity per, DateTime dtStart, DateTime dtEnd, int termNumber)
		{
			// ApiException from the accounting library is wrapped in PluginApiException for the
			// host; other exceptions pass through unchanged.
			try
			{
				return XeroProfitAndLossReport.InitializeProfitAndLossReport(this, per, dtStart, dtEnd, termNumber);
			}
			catch (ApiException Ex)
			{
				throw new PluginApiException(Ex);
			}
		}
		/// <summary>
		/// Adds data a Profit and Loss Report from the Plugin - data will only be added if row matches (eg. row was initialized before).
		/// </summary>
		/// <param name="finstatementreportPnl"></param>
		/// <param name="dtPeriodStart"></param>
		/// <param name="dtPeriodEnd"></param>
		/// <param name="periodNumber"></param>
		/// <returns></returns>
		public bool AddProfitAndLossReportData(IFinancialStatementReport finstatementreportPnl, DateTime dtPeriodStart, DateTime dtPeriodEnd, int periodNumber)
		{
			try
			{
				return XeroProfitAndLossReport.FAddProfitAndLossReportData(this, finstatementreportPnl, dtPeriodStart, dtPeriodEnd, periodNumber);
			}
			catch (ApiException Ex)
			{
				throw new PluginApiException(Ex);
			}
		}

		/// <summary>
		/// Initializes and returns a Balance Sheet Report from the Plugin.
		/// </summary>
		/// <param name="per"></param>
		/// <param name="dtBalanceSheet"></param>
		/// <param name="termNumber"></param>
		public IFinancialStatementReport InitializeBalanceSheetReport(Periodicity per, DateTime dtBalanceSheet, int termNumber)
		{
			try
			{
				return XeroBalanceSheetReport.InitializeBalanceSheetReport(this, per, dtBalanceSheet, termNumber);
			}
			catch (ApiException Ex)
			{
				throw new PluginApiException(Ex);
			}
		}
		/// <summary>
		/// Adds data a Balance Sheet Report from the Plugin - data will only be added if row matches (eg. row was initialized before).
		/// </summary>
		/// <param name="finstatementreportBal"></param>
		/// <param name="dtBalanceSheet"></param>
		/// <param name="periodNumber"></param>
		/// <returns></returns>
		public bool AddBalanceSheetReportData(IFinancialStatementReport finstatementreportBal, DateTime dtBalanceSheet, int periodNumber)
		{
			try
			{
				return XeroBalanceSheetReport.FAddBalanceSheetReportData(this, finstatementreportBal, dtBalanceSheet, periodNumber);
			}
			catch (ApiException Ex)
			{
				throw new PluginApiException(Ex);
			}
		}

		private readonly Dictionary<string, Account> _mapStringAccounts = new Dictionary<string, Account>();
		private readonly Collection<IFinancialStatementReport> _rgfinstatementreport = new Collection<IFinancialStatementReport>();
		#endregion

		#region Private Methods
		private IOAuthSession _CreateNewSession()
		{
			// OAuth public session
			_consumerSession = new XeroApiPublicSession(_strUserAgent, _strConsumerKey, _strConsumerSecret, new InMemoryTokenRepository());
			_consumerSession.MessageLogger = new DebugMessageLogger();
			
			return _consumerSession;
		}
		/// <summary>
		/// Must run after _CreateNewSession, because it uses _consumerSession with no null check.
		/// </summary>
		private IToken _GetRequestToken()
		{
			_tokenRequest = _consumerSession.GetRequestToken();
			return _tokenRequest;
		}
		private void _GetUserAuthorisation()
		{
			if (_consumerSession != null)
			{
				string strAuthorizationUrl = _consumerSession.GetUserAuthorizationUrl();

				// Opens the authorisation page in the user's default browser; the code shown there
				// is passed back through AuthorizeConnection.
				Process.Start(strAuthorizationUrl);
			}
		}
		private AccessToken _RequestAccessToken(string providedVerificationCode)
		{
			// The code is stored as given but trimmed before the exchange, so stray spaces from
			// pasting do not cause a failure.
			_strVerificationCode = providedVerificationCode;
			try
			{
				// Get the access token
				_accessToken = this._consumerSession.ExchangeRequestTokenForAccessToken(_strVerificationCode.Trim());
			}
			catch (OAuthException Ex)
			{
				// Xero may return an "internal error" (403) when authorising a previously authorised OAuth session
				// Giving user a second chance to get it right
				Trace.WriteLine("An OAuthException was caught:");
				Trace.WriteLine(Ex.Report);
				// Returning null makes AuthorizeConnection return false while the session is kept,
				// so another code can be tried.
				return null;
			}
			return _accessToken;
		}

		#endregion

		#region Constants
		private const string _strUserAgent = "Forecast Studio Xero Integration";
		private const string _strConsumerKey = "YOUR_CONSUMER_KEY";
		private const string _strConsumerSecret = "YOUR_CONSUMER_SECRET";

		private const string _strCurrentYearEarningsHeading = "Current Year Earnings";
		private const string _strCurrentYearEarningsAccountId = "abababab-abab-abab-abab-abababababab";
		#endregion
		
		#region Members
		private IOAuthSession _consumerSession;
		private IToken _tokenRequest;
		private string _strVerificationCode;
		private AccessToken _accessToken;

		private const string _strName = "Xero";
		private const string _strEndpointUrl = "https://www.xero.com/";

		internal Repository Repository;
		#endregion
	}
}
