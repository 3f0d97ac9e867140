using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using pelreFen;
using System.Net;
using ixroVel.Properties;

namespace ixroVel
{
    #region ConnectCloud
    /// <summary>
    /// The help class calls the Connect Cloud web server and deserializes the XML authentication
    /// stored in "fetch.php"
    /// </summary>
    class ConnectCloud
    {
        // the Connect Cloud web server and url paths to the Connect Cloud service; the environment
        // variable IXROVEL_CONNECT_URL points a run at another server, e.g. a stand-in on this machine.
        private static string _strConnectServiceEndpoint
        {
            get { return Environment.GetEnvironmentVariable("IXROVEL_CONNECT_URL") ?? "https://connect.example"; }
        }
        /// <summary>
        /// The query string is appended to this path in Connect, so the path must not carry a query
        /// of its own.
        /// </summary>
        private static string _strConnectServiceEndpointIndex
        {
            get { return _strConnectServiceEndpoint+"/index.php"; }
        }
        /// <summary>
        /// FetchAuthentication adds only user_key to this path; the response body must be XML whose
        /// root element is connect.
        /// </summary>
        private static string _strConnectServiceEndpointFetch
        {
            get { return _strConnectServiceEndpoint+"/fetch.php"; }
        }

        /// <summary>
        /// Logon to the SYRINOR Connet web service to then display access token and user informaiton
        /// </summary>
        /// <param name="strUserKey">the user key to show on the web page</param>
        /// <param name="strLicenceKey">the licence key to show on the web page</param>
        public static void Connect(string strUserKey, string strLicenceKey)
        {
            // Both keys are percent-escaped and null becomes an empty value, so the URL is always
            // well formed. For example, a key of "a b&c" is sent as "a%20b%26c".
            string strIndex = String.Format(
                        // for the integration the web service that will be called to display authentication is
                        // located at /index.php on the Connect web site, with URL encoded parameters "user_key" and "licence_key"
                        "{0}?user_key={1}&licence_key={2}",

                        // index.html is the web page that displays the authentication XML.
                        _strConnectServiceEndpointIndex,

                        // the parameter "user_key" is used for the user's key value
                        Uri.EscapeDataString(strUserKey ?? String.Empty),

                        // the parameter "licence_key" will be previously obtained from SYRINOR
                        Uri.EscapeDataString(strLicenceKey ?? String.Empty)
                        );

            // start the index.php web server which locates the QuickBooks Online Connect Cloud
            // web service. The user logs on, approves OSA permissions, then the authentication
            // XML is stored on a retrieval site that the plug-in will hit later to obtain OSA authentication.
            System.Diagnostics.Process.Start(strIndex);            
        }

        /// <summary>
        /// Perform authentication with the cloud for CLIENT applications (such as CSA/IA/FSG)
        /// </summary>
        /// <param name="service">on which service. For now the only service option is QBO.</param>
        /// <param name="strUserKey">the user key used to locate the stored XML on fetch.php</param>
        /// <returns>the authentication class with oAuth token, secret, realm, and expiry date</returns>
        public static connectService FetchAuthentication(ServiceName service, string strUserKey)
        {
            // the authentication result to return back to OSA
            connectService resultAuth = null;

            // the HTML return results, which offers the sought authentication XML
            string strHtmlResultXml;

            // the Url to call which will locate the XML upon success
            string strUrlPath = String.Format(
                        // for the service call the web service that will allow an OSA client to
                        // locate the oAuth authentication for a service to perform the desired action.
                        // In this case the web service is at /fetch.php on the Connect web site
                        "{0}?user_key={1}", 

                        // the fetch.php service URL will locate the XML with the oAuth authentication
                        _strConnectServiceEndpointFetch, 

                        // The user_key parameter that was previously specified by the user
                        Uri.EscapeDataString(strUserKey ?? String.Empty)
                        );

            // Every failure path ends with a trace line and a null result, so callers must treat
            // null as "no token available".
            try
            {
                // SmartWebClient.DownloadString catches its own exceptions and returns null. A
                // null body then makes the StringReader below throw, and that throw lands in the
                // catch here.
                using ( SmartWebClient clientHttpRequest = new SmartWebClient() )
                {
                    // try to obtain the HTML reponse with the accounting service End Point authentication
                    strHtmlResultXml = clientHttpRequest.DownloadString(strUrlPath);
                }

                // process the HTML result XML into C# class objects
                connect xmlAuthentication = _XmlDeserializeFromString(strHtmlResultXml);

                // make sure the results match and that the user key specified returns
                // the expected result calling from memory to protect against one closing off the other
                if (xmlAuthentication.userkey == strUserKey)
                {
                    // step through each accounting service authentication to look for the specified service
                    foreach (connectService connectService in xmlAuthentication.service)
                    {
                        // if the service up for authentication matches what is sought...
                        if(connectService.name.ToUpper() == service.ToString().ToUpper())
                        {
                            // The first matching service wins. Any later duplicates of the same
                            // name are ignored.
                            resultAuth = connectService;
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // The exception is traced without its details and then dropped.
                Trace.WriteLine("[E] Error fetching authentication from Connect service.");
            }

            // This is null unless the user key matched and a service of the requested name was
            // present.
            return resultAuth;
        }

        /// <summary>
        /// Intepret C# class objects from the authentication XML
        /// </summary>
        /// <param name="strData">XML data from the SYRINOR Connect service fetch.php URL</param>
        /// <returns>C# class objects matching the xml results</returns>
        private static connect _XmlDeserializeFromString(string strData)
        {
            // The serializer is built for the connect root type, so a document whose root is
            // anything else throws on Deserialize.
            XmlSerializer ser = new XmlSerializer(typeof(connect));
            connect result;

            // DTDs are skipped and no external entities are resolved, so only the inline XML text
            // shapes the result.
            using(TextReader tr = new StringReader(strData))
            using(XmlReader xr = XmlReader.Create(tr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
            {
                // Malformed XML throws here rather than returning null. The caller relies on its
                // own catch for that.
                result = (connect)ser.Deserialize(xr);
            }

            return result;
        }

        /// <summary>
        /// this enum will expand over time to include additional services from SYRINOR Connect cloud.
        /// For now the only service is QBO.
        /// </summary>
        public enum ServiceName
        {
            /// <summary>
            /// the one and only service enum at this time - QuickBooks Online
            /// </summary>
            Qbo
        }
    }
    #endregion

    #region FinancialStatementReport
    /// <summary>
    /// This is the main report class, which will contain the multiple rows constructed from
    /// the report data. This class in essence represents the SYRINOR class of the same name, 
    /// which derives from a list of rows, with each row deriving from class "AccountInRptType".
    /// The multiple objects of class "AccountInRptType" are really only "stubbed" to contain the data that
    /// OSA needs to subsequently parse the report to show the rows of data. However, OSA 
    /// only needs to see the row identifiers and the respective row data. 
    /// This class creates that 
    /// 
    /// In contrast, OSA uses the report.Rows[x].Accounts[x] class array to iterate through the account
    /// information that more closely represents a typical financial account. I.e., the OSA code uses the SYRINOR
    /// class of "Account". However, I do not use that "Account" class in interfacing with the SYRINOR developer
    /// side of the house.
    /// 
    /// My approach was to "roll out" report data and assign that data to the report row at the lowest level 
    /// possible. It is a lot easier to navigate through report rows and has seemed to work. Unless otherwise 
    /// documented there are no other known consequences of this alternate approach.
    /// </summary>
    class FinancialStatementReport : IFinancialStatementReport
    {
		#region Member methods         

        /// <summary>
        /// Create instance by specifying basic report parameters.
        /// </summary>
        /// <param name="financialStatementType">Which report the content represents. In general
        /// this should be one of the supported financial statement types, 
        /// such as "ProfitAndLossStatement"or "BalanceSheet".</param>
        /// <param name="setPeriodicity">The periodicity to use</param>
        /// <param name="startDate">The start date for the report</param>
        /// <param name="endDate">The end date for the report</param>
        /// <param name="setTerm">The number of periods to run back from the current period.</param>
		public FinancialStatementReport(FinancialStatement financialStatementType, Periodicity setPeriodicity, 
                                        DateTime startDate, DateTime endDate, int setTerm)
		{
			// The constructor adds no rows. Term also sets how many data columns every row added
			// later will get.
			_finstatement = financialStatementType;
            _per = setPeriodicity;
            _dtStart = startDate;            
            _dtEnd = endDate;
            _term = setTerm;
		}
		#endregion


        #region FinancialStatementReport IFinancialStatementReport Members

        // Identified the report type being represented
        public FinancialStatement FinancialStatementType
        {
            get
            {
                return _finstatement;
            }
        }

        // The Periodicity for the report
        public Periodicity Periodicity
        {
            get
            {
                return _per;
            }
        }

        // The start date for the report
        public DateTime StartDate
        {
            get
            {
                return _dtStart;
            }
        }

        // The end date for the report
        public DateTime EndDate
        {
            get
            {
                return _dtEnd;
            }
        }

        // The history count (periods to subract to find the start date to report totals)
        public int Term
        {
            get
            {
                return _term;
            }
        }

        // The rows within the report
        public ReadOnlyCollection<IFinancialStatementReportRow> Rows
        {
            get
            {
                // Each call wraps the live row list in a new read-only view. The view reflects
                // later inserts, but its enumerator fails if rows are added mid-loop.
                return new ReadOnlyCollection<IFinancialStatementReportRow>(_rgfinsrRow);
            }
        }

        // Clear out all rows
        public void ClearRows()
        {
            // Both lists are cleared together so that the index of an identifier keeps matching
            // the index of its row.
            _rgfinsrRow.Clear();
            _rgstrRowIdentifiers.Clear();
        }

        /// <summary>
        /// AddRow returns the existing row when the identifier is already present and does not move
        /// it, even if before/after are given. An empty or null identifier adds nothing and returns
        /// null.
        /// </summary>
        internal IFinancialStatementReportRow AddRow(string strIdentifier, string strHeading, 
            int ccolData, bool fIsGroupedAccountsRow, IFinancialStatementReportRow finsrrBefore, IFinancialStatementReportRow finsrrAfter)
        {
            IFinancialStatementReportRow finsrr = null;

            // Callers must pass a non-empty identifier, or they receive null and later
            // dereferences of the result fail.
            if (!String.IsNullOrEmpty(strIdentifier))
            {
                if (ContainsRow(strIdentifier))
                {
                    finsrr = GetRow(strIdentifier);
                }

                if (finsrr == null)
                {
                    finsrr = new FinancialStatementReportRow(strIdentifier, strHeading, ccolData, fIsGroupedAccountsRow);

                    int iRow;

                    // The before-row takes precedence over the after-row. An anchor that is not in
                    // the report is ignored, and the new row goes to the end.
                    if (finsrrBefore != null && _rgfinsrRow.Contains(finsrrBefore))
                    {
                        iRow = _rgfinsrRow.IndexOf(finsrrBefore);
                        // The row and its identifier are inserted at the same index, keeping the
                        // two lists parallel for GetRow.
                        _rgfinsrRow.Insert(iRow, finsrr);
                        _rgstrRowIdentifiers.Insert(iRow, strIdentifier);
                    }
                    else if (finsrrAfter != null && _rgfinsrRow.Contains(finsrrAfter))
                    {
                        // Inserting at the index after the anchor places the new row directly
                        // below it. For an anchor at index 4 the new row lands at index 5.
                        iRow = _rgfinsrRow.IndexOf(finsrrAfter) + 1;
                        _rgfinsrRow.Insert(iRow, finsrr);
                        _rgstrRowIdentifiers.Insert(iRow, strIdentifier);
                    }
                    else
                    {
                        // With no usable anchor the row is appended. Example: an empty report gets
                        // its first row at index 0.
                        _rgfinsrRow.Add(finsrr);
                        _rgstrRowIdentifiers.Add(strIdentifier);
                    }
                }
            }

            return finsrr;
        }        

        // for local cross-class use add row information by account type. This was needed for add row logic
        // on the SYRINOR side, to properly sort by account type, as this code determines which account type and to
        // place grouped accounts rows in the proper heading category
        internal void AddRowByAccountType(AccountType accRow, AccountClass accountclRow, bool fRowIsGroupedAccountsRow,
                                          string strAccountId, string strTitleOrHeading, string strData,
                                          int periodNumber, ref IFinancialStatementReportRow finsrrPriorAdded)
        {
            // the row being sought that may already exist, or that will be added
            IFinancialStatementReportRow finsrr = null;

            // maybe the expected account type has been returned; see if it matches what is already added
            if (accRow != AccountType.NoneOrOther)
            {
                // this row matches the account type that was sought
                IFinancialStatementReportRow finsrrMatching = null;

                // This flag becomes true once the first headed row of the wanted account type is
                // seen. The next row of a different kind then decides where the new row goes.
                bool fAccountSectionStarted = false;

                // find the first row (if it exists) that contains a matching account type
                foreach (IFinancialStatementReportRow finsrrExisting in Rows)
                {
                    // Rows without a heading are skipped as anchors even when their type matches.
                    if (finsrrExisting.AccountType == accRow && !String.IsNullOrEmpty(finsrrExisting.Heading))
                    {
                        // remember the matching row, but go on to find where the current row being processed will go
                        finsrrMatching = finsrrExisting;
                        fAccountSectionStarted = true;

                        // keep processing until the first account that already exists comes after the current one
                        if (String.Compare(strTitleOrHeading, finsrrExisting.Heading) < 0)
                        {
                            finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, 
                                finsrrExisting, null);
                            // Breaking right after AddRow is required. The underlying list has
                            // changed, and continuing this foreach over Rows would throw.
                            break;
                        }
                    }
                    else if (fAccountSectionStarted)
                    {
                        // if they weren't alphabetically numerically ahead of the current one, make sure that
                        // the current one won't go immediately after the matching one or all other
                        // rows of the matching account type
                        int iRow = Rows.IndexOf(finsrrExisting);
                        // The row count is taken once. No rows are added inside the scan below, so
                        // it stays valid there.
                        int cRows = Rows.Count;

                        // look for other rows for the account type
                        // crawl through the rows to find additional candidate rows
                        IList<IFinancialStatementReportRow> rgfinsrCandidateRows =
                            new Collection<IFinancialStatementReportRow>();

                        bool fFoundMatchingAccount = false;
                        IFinancialStatementReportRow finsrrCandidateRow = null;

                        // any rows added after the matching row must be checked for position comparison,
                        // or for being a grouped accounts row
                        if (iRow < cRows - 1)
                        {
                            // The scan walks forward over rows that are either of the wanted type
                            // or grouped-accounts rows. It stops at the first row of any other
                            // type.
                            for (int iRowAfter = iRow + 1; iRowAfter <= cRows - 1; iRowAfter++)
                            {
                                finsrrCandidateRow = Rows[iRowAfter];

                                if (finsrrCandidateRow == null || (finsrrCandidateRow.AccountType != accRow
                                    && !finsrrCandidateRow.IsGroupedAccountsRow))
                                {
                                    break;
                                }

                                rgfinsrCandidateRows.Add(finsrrCandidateRow);

                                if (finsrrCandidateRow.AccountType == accRow)
                                {
                                    fFoundMatchingAccount = true;
                                }
                            }
                        }

                        // If no further row of the same type follows, the outer loop ends. The
                        // fallback after the loop then inserts after the last matching headed row.
                        if (!fFoundMatchingAccount)
                        {
                            break;
                        }

                        foreach (IFinancialStatementReportRow finsrrCandidate in rgfinsrCandidateRows)
                        {
                            if (String.Compare(strTitleOrHeading, finsrrCandidate.Heading) < 0)
                            {
                                // The new row takes its type, class and subclass from the row it
                                // is inserted before. Because accRow and accountclRow are
                                // overwritten here, the final assignment below copies the
                                // neighbour's values.
                                finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow,
                                    finsrrCandidate, null);
                                accRow = finsrrCandidate.AccountType;
                                accountclRow = finsrrCandidate.AccountClassType;
                                finsrr.AccountSubClassType = finsrrCandidate.AccountSubClassType;
                                break;
                            }
                        }

                        // already found the candidate to use
                        if (finsrr != null)
                        {
                            // Ending the foreach here avoids enumerating Rows after the insert.
                            break;
                        }

                        // at this point if no candidates were found, just use the last one
                        finsrrMatching = rgfinsrCandidateRows[rgfinsrCandidateRows.Count - 1];

                        if (finsrrMatching == null)
                        {
                            break;
                        }

                        // add after the matching row
                        finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, null, finsrrMatching);
                        accRow = finsrrMatching.AccountType;
                        accountclRow = finsrrMatching.AccountClassType;
                        finsrr.AccountSubClassType = finsrrMatching.AccountSubClassType;

                        break;
                    }
                }

                // if there was no row added and there is a matching account type, just add next to the last one found
                if (finsrr == null && finsrrMatching != null && Rows.Count > 0)
                {
                    // This covers the case where the new heading sorts after every headed row of
                    // its type with nothing following. It goes directly after the last match.
                    finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, 
                        null, finsrrMatching);
                }
            }
            else if (fRowIsGroupedAccountsRow && finsrrPriorAdded != null)
            {
                // A grouped-accounts row with no type of its own is sorted among the rows that
                // follow the previously added row of the same type.
                AccountType accBeingCriteria = finsrrPriorAdded.AccountType;
                
                // if it the grouped account rows, assume the next sort order is same account type if
                // one exists; otherwise, just add after
                int iRow = Rows.IndexOf(finsrrPriorAdded);
                int cRows = Rows.Count;

                // look for other rows for the account type
                // crawl through the rows to find additional candidate rows
                IList<IFinancialStatementReportRow> rgfinsrCandidateRows =
                    new Collection<IFinancialStatementReportRow>();

                bool fFoundMatchingAccount = false;
                IFinancialStatementReportRow finsrrCandidateRow = null;

                // any rows added after the matching row must be checked for position comparison,
                // or for being a grouped accounts row
                if (iRow < cRows - 1)
                {
                    for (int iRowAfter = iRow + 1; iRowAfter <= cRows - 1; iRowAfter++)
                    {
                        finsrrCandidateRow = Rows[iRowAfter];

                        if (finsrrCandidateRow == null || (finsrrCandidateRow.AccountType != accBeingCriteria
                            && !finsrrCandidateRow.IsGroupedAccountsRow))
                        {
                            break;
                        }

                        rgfinsrCandidateRows.Add(finsrrCandidateRow);

                        if (finsrrCandidateRow.AccountType == accBeingCriteria)
                        {
                            fFoundMatchingAccount = true;
                        }
                    }
                }

                // With no row of the same type after the previous one, nothing is placed here. The
                // final fallback then puts the row right after finsrrPriorAdded.
                if (fFoundMatchingAccount)
                {
                    foreach (IFinancialStatementReportRow finsrrCandidate in rgfinsrCandidateRows)
                    {
                        if (String.Compare(strTitleOrHeading, finsrrCandidate.Heading) < 0)
                        {
                            // No enumeration of Rows is active over the candidate list, so
                            // inserting before the break is allowed here.
                            finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow,
                                finsrrCandidate, null);
                            accRow = finsrrCandidate.AccountType;
                            accountclRow = finsrrCandidate.AccountClassType;
                            finsrr.AccountSubClassType = finsrrCandidate.AccountSubClassType;
                            break;
                        }
                    }

                    if (finsrr == null)
                    {
                        // at this point if no candidates were found, just use the last one
                        IFinancialStatementReportRow finsrrMatching = rgfinsrCandidateRows[rgfinsrCandidateRows.Count - 1];

                        // add after the matching row
                        if (finsrrMatching != null)
                        {
                            finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, null,
                                finsrrMatching);
                            accRow = finsrrMatching.AccountType;
                            accountclRow = finsrrMatching.AccountClassType;
                            finsrr.AccountSubClassType = finsrrMatching.AccountSubClassType;
                        }
                    }
                }
            }
            else if (fRowIsGroupedAccountsRow && Rows != null && Rows.Count > 0)
            {
                // if it is a grouped accounts row, it should take on the properties of the first row if it has already been added
                // the other grouped accounts rows will assign their properties in a post-processing step, that looks at each grouped
                // accounts row, finds the prior row with an account type, and assigns its properties.

                // SYRINOR expects this to be set, so find the row in which it was added and update the row based upon the row before it

                IFinancialStatementReportRow finsrrFirstRow = Rows[0];

                // A grouped row goes above the first row only when that row already has a type.
                // Otherwise it falls through to the generic placement below.
                if (finsrrFirstRow != null && finsrrFirstRow.AccountType != AccountType.NoneOrOther)
                {
                    // The row is inserted before the first row, so after this call it becomes
                    // Rows[0] itself.
                    finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, finsrrFirstRow, null);
                    accRow = finsrrFirstRow.AccountType;
                    accountclRow = finsrrFirstRow.AccountClassType;

                    // unlike other properties of the row, they can only be set within this class as a read-only property to external classes
                    // this wasn't set in the original OSA for Intuit code, but it seems worthwhile to have that additonal information
                    // available
                    finsrr.AccountSubClassType = finsrrFirstRow.AccountSubClassType;

                }
            }

            // no account was found, so see if it has already been added. if added the new row will go after the last item added
            if (finsrr == null)
            {
                // Chaining after the prior row keeps rows in the order the caller supplies them
                // when no type-based position is found.
                if (finsrrPriorAdded != null)
                {
                    finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, null, 
                        finsrrPriorAdded);
                }
                else
                {
                    // no other alternative, just add to the top in the logical corresponding section so that it can be found later
                    IFinancialStatementReportRow finsrrToAddBefore = null;

                    if (Rows.Count > 0)
                    {
                        // With no prior row the new row goes to the top. For an empty report it is
                        // simply the first row.
                        finsrrToAddBefore = Rows[0];
                    }

                    finsrr = AddRow(strAccountId, strTitleOrHeading, Term, fRowIsGroupedAccountsRow, finsrrToAddBefore, null);
                }
            }

            // finsrr is null only when strAccountId is empty, because AddRow then adds nothing. In
            // that case the data and finsrrPriorAdded are left unchanged.
            if (finsrr != null)
            {
                // assign row data
                finsrr.AccountType = accRow;
                finsrr.AccountClassType = accountclRow;

                // periodNumber is 1-based. With Term 3, period 3 writes Data[2], and a period
                // above 3 is skipped. A period of 0 or less is not filtered by this check.
                if (finsrr.Data.Length > 0 && periodNumber <= finsrr.Data.Length)
                {
                    // Non-numeric text is stored as 0.0 because DoubleFromString never throws.
                    finsrr.Data[periodNumber - 1] = DoubleFromString(strData);
                }

                // The caller's reference is updated so that the next call can place its row
                // relative to this one.
                finsrrPriorAdded = finsrr;
            }
        }        

        /// <summary>
        /// After all rows are added and all rows processed, if a grouped accounts row has
        /// not been assigned a class type or type, then set those types to match the respective
        /// section heading which appears directly above (underneath it's class type) or which is 
        /// above it. Keep stepping back upwards by one until an assigned class type is assigned
        /// </summary>
        internal void TryToSetGroupedAccountsRowProperties()
        {
            // A single row has no neighbour to inherit from, so reports with fewer than two rows
            // are left unchanged.
            if (Rows != null && Rows.Count > 1)
            {
                IFinancialStatementReportRow finsrrPrevious = null;
                bool fFoundRow = false;

                // Only row properties are changed inside this loop and no rows are added, so
                // enumerating Rows here is allowed.
                foreach (IFinancialStatementReportRow finsrrProbe in Rows)
                {
                    if (finsrrProbe.IsGroupedAccountsRow && finsrrProbe.AccountType == AccountType.NoneOrOther)
                    {
                        fFoundRow = false;

                        // The first pass copies from the nearest following row of the same type as
                        // the row above. If the probe is the last row, it copies from the row
                        // above directly.
                        if (finsrrPrevious != null && finsrrPrevious.AccountType != AccountType.NoneOrOther)
                        {
                            AccountType accBeingCriteria = finsrrPrevious.AccountType;

                            // if it the grouped account rows, assume the next sort order is same account type if
                            // one exists; otherwise, just add after
                            int iRow = Rows.IndexOf(finsrrProbe);
                            int cRows = Rows.Count;

                            // look for other rows for the account type
                            // crawl through the rows to find additional candidate rows
                            IList<IFinancialStatementReportRow> rgfinsrCandidateRows =
                                new Collection<IFinancialStatementReportRow>();

                            IFinancialStatementReportRow finsrrCandidateRow = null;

                            // any rows added after the matching row E must be checked for position comparison,
                            // or for being a grouped accounts row
                            if (iRow < cRows - 1)
                            {
                                for (int iRowAfter = iRow + 1; iRowAfter <= cRows - 1; iRowAfter++)
                                {
                                    finsrrCandidateRow = Rows[iRowAfter];

                                    if (finsrrCandidateRow == null || (finsrrCandidateRow.AccountType != accBeingCriteria
                                        && !finsrrCandidateRow.IsGroupedAccountsRow))
                                    {
                                        break;
                                    }

                                    if (finsrrCandidateRow.AccountType == accBeingCriteria)
                                    {
                                        finsrrProbe.AccountType = finsrrCandidateRow.AccountType;
                                        finsrrProbe.AccountClassType = finsrrCandidateRow.AccountClassType;
                                        finsrrProbe.AccountSubClassType = finsrrCandidateRow.AccountSubClassType;
                                        fFoundRow = true;
                                        break;
                                    }
                                }
                            }
                            else
                            {
                                finsrrProbe.AccountType = finsrrPrevious.AccountType;
                                finsrrProbe.AccountClassType = finsrrPrevious.AccountClassType;
                                finsrrProbe.AccountSubClassType = finsrrPrevious.AccountSubClassType;
                                fFoundRow = true;
                            }
                        }

                        // The second pass takes the first following row that is not a grouped row.
                        // If that row has no type, the probe stays NoneOrOther.
                        if (!fFoundRow)
                        {
                            int iRow = Rows.IndexOf(finsrrProbe);
                            int cRows = Rows.Count;

                            IFinancialStatementReportRow finsrrCandidateRow = null;

                            // any rows added after the matching row must be checked for position comparison,
                            // or for being a grouped accounts row
                            if (iRow < cRows - 1)
                            {
                                for (int iRowAfter = iRow + 1; iRowAfter <= cRows - 1; iRowAfter++)
                                {
                                    finsrrCandidateRow = Rows[iRowAfter];

                                    if (finsrrCandidateRow == null)
                                    {
                                        break;
                                    }

                                    // just use the one that was not a grouped accounts row
                                    if (!finsrrCandidateRow.IsGroupedAccountsRow)
                                    {
                                        if (finsrrCandidateRow.AccountType == AccountType.NoneOrOther)
                                        {
                                            // if it occurs in this workflow it is an error that none of the
                                            // rows below had an account type already asssigned
                                            break;
                                        }

                                        finsrrProbe.AccountType = finsrrCandidateRow.AccountType;
                                        finsrrProbe.AccountClassType = finsrrCandidateRow.AccountClassType;
                                        finsrrProbe.AccountSubClassType = finsrrCandidateRow.AccountSubClassType;


                                        break;
                                    }
                                }
                            }
                        }
                    }

                    // Previous is advanced for every row, including ones just given a type. A run
                    // of grouped rows can therefore inherit along the chain.
                    finsrrPrevious = finsrrProbe;
                }
            }
        }

        public IFinancialStatementReportRow GetRow(string strIdentifier)
        {
            if (!ContainsRow(strIdentifier))
            {
                return null;
            }

            // This lookup depends on the identifier list being parallel to the row list. Both are
            // only ever changed together in AddRow and ClearRows.
            return _rgfinsrRow[_rgstrRowIdentifiers.IndexOf(strIdentifier)];
        }

        public bool ContainsRow(string strIdentifier)
        {
            bool r = false;

            if (!String.IsNullOrEmpty(strIdentifier))
            {
                // If the two lists ever differ in length, no identifier is reported as present.
                // AddRow would then add duplicates rather than return the stored row.
                if (_rgfinsrRow.Count > 0 &&
                                (_rgstrRowIdentifiers.Count() == _rgfinsrRow.Count()))
                {
                    r = _rgstrRowIdentifiers.Contains(strIdentifier);
                }
            }

            return r;
        }        

		#endregion

		#region Implementation Details
        // these members correspond to the SYRINOR interface IFinancialStatementReport for
        // which the read-only properties are surfaced
        private readonly Periodicity _per;

        private readonly DateTime _dtStart;

        private readonly DateTime _dtEnd;

        private readonly int _term;

        private readonly FinancialStatement _finstatement;

        // private members which track the report rows and their identifiers
        private readonly Collection<IFinancialStatementReportRow> _rgfinsrRow = new Collection<IFinancialStatementReportRow>();

        private readonly Collection<string> _rgstrRowIdentifiers = new Collection<string>();
		#endregion

        /// <summary>
        /// Parsing uses the current culture, so "1,234.5" and "1.234,5" read differently depending
        /// on machine settings. Any parse failure yields 0.0.
        /// </summary>
        public static double DoubleFromString(string strNumericalData)
        {
            // not all posted data may be numeric in nature, so do not assume; if not just return 0.0d
            double sdResult;
            // TryParse sets the out value to 0 on failure, so no separate check is needed.
            Double.TryParse(strNumericalData, out sdResult);
            return sdResult;
        }        

    }
    #endregion

    #region FinancialStatementReportRow
    /// <summary>
    /// This is the child report class, with each row populated and which is displayed by OSA
    /// as the row within the financial statement being represented. See further
    /// comments at the parent class FinancialStatementReport for how it repesents the SYRINOR class
    /// with the similar name + Report. The row names also appear to match as to similarity.
    /// </summary>
    class FinancialStatementReportRow : IFinancialStatementReportRow
    {
		#region Member methods
        // constructor to populate the standard report row for use in display consumption
        public FinancialStatementReportRow(string strIdentifierSet, string strHeadingSet, 
                int ccolData, bool fIsGroupedAccountsRow)
        {
            // The identifier and heading are fixed for the row's lifetime. Only type, class and
            // subclass can change later.
            _strIdentifier = strIdentifierSet;
            _strHeading = strHeadingSet;
            // Every data column starts at 0.0, so periods that are never posted report zero.
            _rgsdData = new double[ccolData];
            _fIsGroupedAccountsRow = fIsGroupedAccountsRow;
        }
		#endregion


        #region FinancialStatementReportRow IFinancialStatementReportRow Members

        public string Identifier
        {
            get
            {
                return _strIdentifier;
            }
        }

        public string Heading
        {
            get
            {
                return _strHeading;
            }
        }

        public double[] Data
        {
            get
            {
                // The array itself is returned, so callers write period values straight into the
                // row.
                return _rgsdData; 
            }
        }

        public bool IsGroupedAccountsRow
        {
            get
            {
                return _fIsGroupedAccountsRow;
            }
        }

        public AccountType AccountType
        {
            get
            {
                return _acc;
            }
            set
            {
                 _acc = value;
            }
        }

        public AccountClass AccountClassType
        {
            get
            {
                return _accountcl;
            }
            set
            {
                _accountcl = value;
            }
        }

        public AccountSubClass AccountSubClassType
        {
            get
            {
                return _accountsubcl;
            }
            set
            {
                _accountsubcl = value;
            }
        }

        #endregion

		#region FinancialStatementReportRow Static Class methods
        public static string GetNonAccountRowIdentifier(string strRowTitleOrHeading)
        {
            // The fixed prefix keeps non-account identifiers apart from account ids. A null or
            // empty heading yields the bare prefix, so all such rows share one identifier and
            // AddRow merges them into one row.
            string r = "NonAccountRow|!@#$%^&*()|";

            if (!String.IsNullOrEmpty(strRowTitleOrHeading))
            {
                r += strRowTitleOrHeading;
            }

            return r;
        }

		#endregion

		#region Implementation Details
        // these members correspond to the SYRINOR interface IFinancialStatementReportRow, for
        // which the read-only properties are surfaced

        private readonly string _strIdentifier = String.Empty;        

        private readonly string _strHeading = String.Empty;

        private readonly double[] _rgsdData;

        private readonly bool _fIsGroupedAccountsRow;

        private AccountType _acc = AccountType.NoneOrOther;

        private AccountClass _accountcl = AccountClass.NoneOrOther;

        private AccountSubClass _accountsubcl = AccountSubClass.NoneOrOther;

		#endregion
    }
    #endregion
}

#region SmartWebClient
/// <summary>
/// Wrapper to timeout the web client on both read AND write, unlike the stock Microsoft web client
/// </summary>
public class SmartWebClient : WebClient
{
    // allows the connect cloud and accounting Apis to pass a method and its arguments to
    // this method to create a delegate 
    delegate string WebClientOp(Uri uriAddress, string strVal);

    // normal timeout to invoke the service
    private int _cmsTimeout = 15000;

    // either raw credentials, with none by default
    private NetworkCredential _ncProxyUser = null;

    #region WebClient internal operation execution logic
    // delegates (functions) to invoke without passing an argument that is not needed or used
    private string _OpDownloadFileAsync(Uri uriAddress, string strVal)
    {
        // The async download starts and returns immediately. Failures that happen later are not
        // seen by _OpExecute's catch blocks.
        base.DownloadFileAsync(uriAddress, strVal);
        return null;
    }

    private string _OpDownloadFile(Uri uriAddress, string strVal)
    {
        base.DownloadFile(uriAddress, strVal);
        return null;
    }

    private string _OpDownloadString(Uri uriAddress, string strVal)
    {
        // strVal is unused here. It exists only so that every operation fits the WebClientOp
        // delegate.
        return base.DownloadString(uriAddress);
    }

    private string _OpTestRead(Uri uriAddress, string strVal)
    {            
        string rv = "false";

        // Opening and disposing the stream proves the server answered. Any failure throws before
        // rv is set, and _OpExecute turns that into null.
        using (this.OpenRead(uriAddress))
        {
            rv = "true";
        }

        return rv;
    }

    // wrapper to all client request exceptions in one spot, allowing for consumption of any network registration
    // errors so that the caller can succeed or fail and an exception will not otherwise be hooked on
    // the calling { } workflow statement
    private string _OpExecute(WebClientOp op, Uri uriAddress, string strVal)
    {
        // keep track of whether or not to keep trying
        bool fAgain = true;

        // the return value
        string strResult = null;

        // Every branch below sets fAgain to false, so each operation is attempted exactly once.
        HttpWebResponse httpResponse = null;

        while (fAgain)
        {
            try
            {
                // first assume that the thread does not have sufficient rights to locate defaults - note that some implementations of
                // IIS and other hosted solutions will deny the abilility for an executing process to try to do this, so each query attempt
                // will take the hit, but it has to try since it is not guaranteed to fail
                // the purpose of this block is to try to grab the Windows thread credentials
                if (_ncProxyUser != null)
                {
                    // use local credentials if set
                    Proxy.Credentials = _ncProxyUser;
                }
                else
                {
                    // with no credentials set, use those of the current thread context
                    if (Credentials == null)
                    {
                        // Default credentials are switched on only when no explicit credentials
                        // were given, so caller-set Credentials are left in place.
                        UseDefaultCredentials = true;
                    }

                    // pass in working credentials either created or defaulted from the calling thread invocation
                    Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                }

                // now invoke
                strResult = op(uriAddress, strVal);

                // if executed successfully without timeout, then clear looper
                fAgain = false;
            }
            catch (WebException webEx)
            {
                // remember the status when failed and note its the error
                Trace.WriteLine(String.Format("Exception: {0}, {1}", webEx.Message, webEx.InnerException));
                // WebExceptions are logged and swallowed. The caller sees null instead of an
                // exception.
                fAgain = false;

                // A 407 status is singled out in the trace because proxy authentication failures
                // will repeat on every call.
                if (webEx.Status == WebExceptionStatus.ProtocolError)
                {
                    httpResponse = webEx.Response as HttpWebResponse;

                    if (httpResponse != null && httpResponse.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                    {
                        Trace.WriteLine("[E] Proxy Authentication required! Comms will fail.");
                    }
                }
                
            }
            catch (Exception ex)
            {
                // remember the status when failed and note its the error
                Trace.WriteLine(String.Format("Exception: {0}, {1}", ex.Message, ex.InnerException));
                fAgain = false;
            }
        }

        // null means the operation failed. For the file operations null is also the success value,
        // so they cannot report failure.
        return strResult;
    }
	#endregion

    #region SmartWebClient Overrides

    // this access method overrides the WebClient default timeout with the one controlled by this class
    // which implements in turn the very subtle difference between reading AND writing allowing
    // multiple timeout parameter management
    protected override WebRequest GetWebRequest(Uri address)
    {
        // The timeout is applied to every request this client creates, so changing Timeout affects
        // the next request made.
        WebRequest wr = base.GetWebRequest(address);
        // The value is in milliseconds, so the default of 15000 means 15 seconds.
        wr.Timeout = _cmsTimeout;

        return wr;
    }
    #endregion
   
    #region SmartWebClient internal custom methods
    // magic property to allow for any timeout
    internal int Timeout
    {
        get
        {
            return _cmsTimeout;
        }
        set
        {
            // A new value takes effect only for requests created after it is set.
            _cmsTimeout = value;
        }
    }

    // simple test to see if there is some internet comms
    internal bool FTestInternetConnection(Uri address)
    {
        string strResult = null;

        // On any failure strResult is null. Convert.ToBoolean(null) returns false, so an
        // unreachable address yields false rather than an exception.
        strResult = _OpExecute(_OpTestRead, address, null);

        // map to bool
        return Convert.ToBoolean(strResult);
    }

    internal void DownloadFileAsync(Uri uriAddress, string strFilename)
    {
        _OpExecute(_OpDownloadFileAsync, uriAddress, strFilename);
    }

    internal void DownloadFile(Uri uriAddress, string strFilename)
    {
        _OpExecute(_OpDownloadFile, uriAddress, strFilename);
    }

    internal void DownloadFile(string strAddress, string strFilename)
    {
        // new Uri throws on a malformed address before _OpExecute runs, so that exception reaches
        // the caller.
        _OpExecute(_OpDownloadFile, new Uri(strAddress), strFilename);
    }

    internal string DownloadString(Uri uriAddress)
    {
        return _OpExecute(_OpDownloadString, uriAddress, null);            
    }

    internal string DownloadString(string strAddress)
    {
        // As with DownloadFile, a malformed address throws here. A network failure returns null.
        return _OpExecute(_OpDownloadString, new Uri(strAddress), null);
    }
    #endregion
}
#endregion
