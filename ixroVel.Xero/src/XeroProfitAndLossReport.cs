/*
 * Builds an income financial statement from the Xero profit and loss report and then fills in
 * values for further periods. InitializeProfitAndLossReport fetches the report for one date range
 * and creates a FinancialStatementReport. It loads the accounts and walks the nested Xero rows
 * recursively, adding one row per account or named non-account row and putting its value in the
 * first period slot. FAddProfitAndLossReportData fetches the report again for another period and
 * writes each row's value into the slot for that period number. It adds account rows that are not
 * there yet, but it only updates non-account rows that already exist. Both paths share
 * _RunDynamicReportWrapperPnl, which retries the API call, and _AccountTypePnlFromXeroAccount,
 * which turns a Xero account into an income statement account type.
 */
using System;
using System.Linq;
using XeroApi;
using XeroApi.Model;
using XeroApi.OAuth;
using pelreFen;

namespace ixroVel
{
	/// <summary>
	/// Row kinds set through GetDynamicReportRowData. The initial load adds only Row and SummaryRow
	/// entries, but the nested Rows of every row are walked whatever its kind.
	/// </summary>
	internal enum DynamicReportRowType
	{
		NoneOrOther = -1,
		Row = 0,
		Section = 1,
		SummaryRow = 2
	}

	/// <summary>
	/// Has only static members. It calls GetDynamicReportRowData and AccountClassFromXeroClass from
	/// its XeroReport base.
	/// </summary>
	class XeroProfitAndLossReport : XeroReport
	{
		/// <summary>
		/// Returns null when the plugin, its Repository or Reports is null, or when no report comes
		/// back from the API. Otherwise it returns the new report after registering it with the
		/// plugin through AddReport.
		/// </summary>
		public static IFinancialStatementReport InitializeProfitAndLossReport( XeroPlugin currentPlugin, Periodicity per, DateTime startDate, DateTime endDate, int term )
		{
			var finstatementreportPnl = default( FinancialStatementReport );

			if ( ( null != currentPlugin ) && ( null != currentPlugin.Repository ) && ( null != currentPlugin.Repository.Reports ) )
			{
				// The whole start-to-end range is fetched as one report, so each row's single
				// value becomes the first period value of the new statement.
				var reportPnl = _RunDynamicReportWrapperPnl(	currentPlugin.Repository.Reports,
																startDate,
																endDate );

				if ( null != reportPnl )
				{
					finstatementreportPnl = new FinancialStatementReport( FinancialStatement.Income,
																		  per,
																		  startDate,
																		  endDate,
																		  term );

					// Called before the walk, which looks up each account row's account with
					// GetAccountFromAccountId to set its type and class.
					currentPlugin.LoadAllAccounts();

					var fGroupedAccountsRowsAdded = false;

					_LoadProfitAndLossReportRows( currentPlugin,
												  reportPnl.Rows,
												  ref finstatementreportPnl,
												  ref fGroupedAccountsRowsAdded );

					// Grouped-row properties are set once after the whole tree is walked, not per
					// row. The flag is raised only when some added row was a grouped-accounts row.
					if ( fGroupedAccountsRowsAdded )
					{
						finstatementreportPnl.TryToSetGroupedAccountsRowProperties();
					}

					// Reached only when a report was fetched, so a failed or empty fetch registers
					// nothing.
					currentPlugin.AddReport( finstatementreportPnl );
				}
			}

			return finstatementreportPnl;
		}

		/// <summary>
		/// Walks depth first, handling each row before recursing into its Rows. Rows are keyed by
		/// account id for account rows and by GetNonAccountRowIdentifier(name) for the others. A
		/// key already in the report is skipped, so the first row met with a given key keeps its
		/// value and later duplicates are dropped.
		/// </summary>
		private static void _LoadProfitAndLossReportRows( XeroPlugin currentPlugin, ReportRow[] rgrowReport, ref FinancialStatementReport finstatementreportPnl, ref bool fGroupedAccountsRowsAdded )
		{
			if ( ( null != currentPlugin ) && ( null != rgrowReport ) && ( null != finstatementreportPnl ) && ( rgrowReport.Length > 0 ) )
			{
				// Uses the array's own bounds rather than 0 and Length - 1.
				for ( var irow = rgrowReport.GetLowerBound(0); irow <= rgrowReport.GetUpperBound(0); irow++ )
				{
					var rowPnlCurrent = rgrowReport[irow];

					if ( null != rowPnlCurrent )
					{
						var strRowType = rowPnlCurrent.RowType;

						if ( false == string.IsNullOrEmpty( strRowType ) )
						{
							// Starts as NoneOrOther and is passed by ref so that
							// GetDynamicReportRowData can set the row's kind.
							var type = DynamicReportRowType.NoneOrOther;
							string strName, strData, strAccountId;
							bool fNameFound, fValueFound, fGroupedRow, fAccountRow;

							XeroReport.GetDynamicReportRowData( rowPnlCurrent,
																ref type,
																out strName,
																out strData,
																out strAccountId,
																out fNameFound,
																out fValueFound,
																out fAccountRow,
																out fGroupedRow );

							// A row without both a name and a value is not added, but its nested
							// rows are still walked below.
							if ( fNameFound && fValueFound )
							{
								if ( ( DynamicReportRowType.Row == type ) || ( DynamicReportRowType.SummaryRow == type ) )
								{
									// For example, an account row with id "abc" is keyed "abc",
									// while a "Total Income" row is keyed by
									// GetNonAccountRowIdentifier("Total Income").
									var strRowKey = ( true == fAccountRow ) ? strAccountId : FinancialStatementReportRow.GetNonAccountRowIdentifier(strName);

									// An empty key, or one already in the report, adds nothing;
									// this is how duplicate keys keep the earlier row.
									if ( ( false == string.IsNullOrEmpty( strRowKey ) ) && ( false == finstatementreportPnl.ContainsRow( strRowKey ) ) )
									{
										var finsrrAdded = finstatementreportPnl.AddRow( strRowKey,
																						strName,
																						finstatementreportPnl.Term,
																						fGroupedRow,
																						null,
																						null );

										if ( null != finsrrAdded )
										{
											// Raises the shared flag that makes the caller run
											// TryToSetGroupedAccountsRowProperties once after the
											// walk.
											if ( true == fGroupedRow )
											{
												fGroupedAccountsRowsAdded = true;
											}

											// Writes only the first period slot; the other slots
											// are filled later through
											// FAddProfitAndLossReportData.
											if ( finsrrAdded.Data.Length > 0 )
											{
												finsrrAdded.Data[(finsrrAdded.Data.GetLowerBound(0))] = FinancialStatementReport.DoubleFromString( strData );
											}

											// Account rows get their type and class from the
											// looked-up account. A non-account row whose name
											// contains "Net Profit" in any letter case, such as
											// "NET PROFIT", gets the net profit type instead.
											if ( fAccountRow )
											{
												var xaccFoundPnl = currentPlugin.GetAccountFromAccountId( strAccountId,
																										  strName );

												if ( null != xaccFoundPnl )
												{
													var acctypePnl = _AccountTypePnlFromXeroAccount( xaccFoundPnl );

													if ( acctypePnl != AccountType.NoneOrOther )
													{
														finsrrAdded.AccountType = acctypePnl;
													}

													// Set whenever the account is found, even when no
													// type was applied above.
													finsrrAdded.AccountClassType = XeroReport.AccountClassFromXeroClass( xaccFoundPnl.Class );
												}
											}
											else if ( strName.ToUpper().Contains( "Net Profit".ToUpper() ) )
											{
												//	for xero, no AccountType value is specified for profit row from profit/loss report
												finsrrAdded.AccountType = AccountType.IncomeStatementNetProfitAfterTax;
											}
										}
									}
								}
							}
						}

						//	recursive call
						_LoadProfitAndLossReportRows(	currentPlugin,
														rowPnlCurrent.Rows,
														ref finstatementreportPnl,
														ref fGroupedAccountsRowsAdded );
					}
				}
			}
		}

		/// <summary>
		/// Fills period periodNumber, counted from 1, of an existing report. The interface argument
		/// is cast to FinancialStatementReport, so any other implementation throws
		/// InvalidCastException. Returns true once a report is fetched and walked, whether or not
		/// any row matched; returns false for null inputs, a periodNumber below 1 or no fetched
		/// report.
		/// </summary>
		public static bool FAddProfitAndLossReportData( XeroPlugin currentPlugin, IFinancialStatementReport finstatementreportPnl, DateTime periodStartDate, DateTime periodEndDate, int periodNumber )
		{
			var fSuccess = false;

			if ( ( null != finstatementreportPnl ) && ( periodNumber > 0 ) && ( null != currentPlugin ) && ( null != currentPlugin.Repository ) && ( null != currentPlugin.Repository.Reports ) )
			{
				var reportPnl = _RunDynamicReportWrapperPnl(	currentPlugin.Repository.Reports,
																periodStartDate,
																periodEndDate );

				if ( null != reportPnl )
				{
					// Holds the most recently updated or added row during the walk. It is passed
					// by ref to AddRowByAccountType when a new account row is added.
					IFinancialStatementReportRow finsrrPriorAdded = null;

					var fGroupedAccountsRowsAdded = false;

	
					_AddProfitAndLossReportDataCore( currentPlugin,
													 reportPnl.Rows,
													 (FinancialStatementReport)finstatementreportPnl,
													 periodNumber,
													 ref finsrrPriorAdded,
													 ref fGroupedAccountsRowsAdded );

					// Grouped rows added during the walk get their properties set once at the end,
					// as in InitializeProfitAndLossReport.
					if ( fGroupedAccountsRowsAdded )
					{
						( (FinancialStatementReport)finstatementreportPnl ).TryToSetGroupedAccountsRowProperties();
					}

					fSuccess = true;
				}
			}

			return fSuccess;
		}

		/// <summary>
		/// Depth-first walk with two cases. Account rows of kind Row are updated by account id, or
		/// added when missing, as with an account that only has activity in later periods.
		/// Non-account rows with a name and value are updated only if a row with their key already
		/// exists, so a summary row not created at initialization is dropped. Account rows of other
		/// kinds are ignored, but their children are still walked.
		/// </summary>
		private static void _AddProfitAndLossReportDataCore( XeroPlugin currentPlugin, ReportRow[] rgrowReport, FinancialStatementReport finstatementreportPnl, int periodNumber, ref IFinancialStatementReportRow finsrrPriorAdded, ref bool fGroupedAccountsRowsAdded )
		{
			if ( ( null != currentPlugin ) && ( null != rgrowReport ) && ( null != finstatementreportPnl ) && ( periodNumber > 0 ) && ( rgrowReport.Length > 0 ) )
			{
				for ( var irow = rgrowReport.GetLowerBound(0); irow <= rgrowReport.GetUpperBound(0); irow++ )
				{
					var rowPnlCurrent = rgrowReport[irow];

					if ( null != rowPnlCurrent )
					{
						var strRowType = rowPnlCurrent.RowType;

						if ( false == string.IsNullOrEmpty( strRowType ) )
						{
							var type = DynamicReportRowType.NoneOrOther;
							string strName, strData, strAccountId;
							bool fNameFound, fValueFound, fGroupedRow, fAccountRow;

							XeroReport.GetDynamicReportRowData(	rowPnlCurrent,
																ref type,
																out strName,
																out strData,
																out strAccountId,
																out fNameFound,
																out fValueFound,
																out fAccountRow,
																out fGroupedRow );

							// Only plain Row entries tied to an account take this path; an account
							// row of kind SummaryRow matches neither branch.
							if (		( true == fNameFound )
									&&	( true == fValueFound )
									&&	( DynamicReportRowType.Row == type )
									&&	( true == fAccountRow ) )
							{
								var finsrrCurrentlyAdded = finstatementreportPnl.GetRow( strAccountId );

								if ( null != finsrrCurrentlyAdded )
								{
									// With periodNumber 3 the value goes into Data[2]. A row whose
									// Data has fewer slots than periodNumber, for example 12 slots
									// and period 13, keeps its values unchanged.
									if ( ( finsrrCurrentlyAdded.Data.Length > 0 ) && ( periodNumber <= finsrrCurrentlyAdded.Data.Length ) )
									{
										finsrrCurrentlyAdded.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString( strData );
									}

									finsrrPriorAdded = finsrrCurrentlyAdded;
								}
								else
								{
									// The row is new for this period, so its account is looked up
									// to choose where AddRowByAccountType places it.
									var xaccFoundPnl = currentPlugin.GetAccountFromAccountId( strAccountId,
																							  strName );

									// An account missing from the loaded list still gets a row,
									// with NoneOrOther type and class, so that its value for this period
									// is kept.
									var acctypePnl = default(AccountType);
									var accclass = default(AccountClass);
										
									if ( null != xaccFoundPnl )
									{
										acctypePnl = _AccountTypePnlFromXeroAccount( xaccFoundPnl );
										accclass = XeroReport.AccountClassFromXeroClass( xaccFoundPnl.Class );
									}
									else
									{
										acctypePnl = AccountType.NoneOrOther;
										accclass = AccountClass.NoneOrOther;
									}

									// The raw value string and period number are handed over, so
									// the new row gets its value for this period from
									// AddRowByAccountType rather than from the code here.
									finstatementreportPnl.AddRowByAccountType(	acctypePnl,
																				accclass,
																				fGroupedRow,
																				strAccountId,
																				strName,
																				strData,
																				periodNumber,
																				ref finsrrPriorAdded );

									if ( fGroupedRow )
									{
										fGroupedAccountsRowsAdded = true;
									}
								}
							}
							else if ( ( true == fNameFound ) && ( false == fAccountRow ) && ( true == fValueFound ) )
							{
								// Uses the same key scheme as the initial load, so a summary row
								// is matched only when its name is the same as in the first fetch.
								var strNonAccountRowKey = FinancialStatementReportRow.GetNonAccountRowIdentifier(strName);

								// No row is created when the lookup fails, so a summary row not
								// created at initialization is skipped.
								var finsrrSummaryRowsPnl = finstatementreportPnl.GetRow( strNonAccountRowKey );

								if ( null != finsrrSummaryRowsPnl )
								{
									if ( ( finsrrSummaryRowsPnl.Data.Length > 0 ) && ( periodNumber <= finsrrSummaryRowsPnl.Data.Length ) )
									{
										finsrrSummaryRowsPnl.Data[periodNumber - 1] = FinancialStatementReport.DoubleFromString( strData );
									}

									finsrrPriorAdded = finsrrSummaryRowsPnl;
								}
							}
						}

						//  Xero has nested report rows
						_AddProfitAndLossReportDataCore(currentPlugin,
														rowPnlCurrent.Rows,
														finstatementreportPnl,
														periodNumber,
														ref finsrrPriorAdded,
														ref fGroupedAccountsRowsAdded );
					}
				}
			}
		}

		/// <summary>
		/// Makes up to 30 attempts and stops at the first non-null report. Each
		/// ApiResponseException before the last attempt sleeps 2 seconds, so at most 58 seconds
		/// pass in sleeps. On the 30th failure the error is traced and rethrown as
		/// PluginApiResponseException. A null result without an exception retries at once with no
		/// sleep, and 30 of those return null. Other exception types are not caught.
		/// </summary>
		private static Report _RunDynamicReportWrapperPnl( XeroApi.ReportRepository reprepository, DateTime dtStart, DateTime dtEnd )
		{
			var reportRet = default( Report );

			for ( int i = 0; (i < 30) && (null == reportRet); i++ ) //xero rate limits us @ 60 requests in a 60 second time period...must throttle for now
			{
				try
				{
					// A new request object is built for each attempt from the same dates.
					var reportPnlDynamic = new XeroApi.Model.Reporting.ProfitAndLossReport( dtStart,
																				dtEnd );
					reportRet = reprepository.RunDynamicReport<XeroApi.Model.Reporting.ProfitAndLossReport>( reportPnlDynamic );
				}
				catch ( XeroApi.Exceptions.ApiResponseException e )
				{
					if ( 29 == i ) //when xero rate limits, the http response content message will be null
					{
						System.Diagnostics.Trace.WriteLine( e.Message + ". " + e.ConsumerResponse.Content );
						throw new PluginApiResponseException( e );
					}
					else //   should be rate limit error so throttle 
					{
						System.Threading.Thread.Sleep(2000);
					}
				}
			}

			return reportRet;
		}

		/// <summary>
		/// Maps in three steps: SystemAccount first, then Type if that gave nothing, then class
		/// alone. Both strings are compared upper-cased, so "bank" and "BANK" match the same case.
		/// In almost every case an Expense class gives OperatingExpenditure and any other class
		/// gives a type-specific result. The account is dereferenced without a null check, so
		/// callers pass only found accounts.
		/// </summary>
		private static AccountType _AccountTypePnlFromXeroAccount( XeroApi.Model.Account xaccSource )
		{
			AccountType acctypeRet = AccountType.NoneOrOther;

			var accclass = AccountClassFromXeroClass( xaccSource.Class );

			// A SystemAccount match wins over Type. For example, SystemAccount "WAGEPAYABLES" with
			// a non-expense class gives SalariesAndWages whatever the Type is.
			if ( !string.IsNullOrEmpty( xaccSource.SystemAccount ) )
			{
				switch ( xaccSource.SystemAccount.ToUpper() )
				{
					case "BANKCURRENCYGAIN":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "CREDITORS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "DEBTORS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "GST":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "GSTONIMPORTS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "HISTORICAL":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "REALISEDCURRENCYGAIN":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "RETAINEDEARNINGS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "ROUNDING":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "TRACKINGTRANSFERS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "UNPAIDEXPCLM":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "UNREALISEDCURRENCYGAIN":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "WAGEPAYABLES":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementSalariesAndWages;
						break;
					default:
						break;
				}
			}

			// Consulted only when SystemAccount was empty or not listed above.
			if ( ( AccountType.NoneOrOther == acctypeRet ) && ( false == string.IsNullOrEmpty( xaccSource.Type ) ) )
			{
				switch ( xaccSource.Type.ToUpper() )
				{
					case "BANK":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "CURRENT":
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "CURRLIAB":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "DEPRECIATN":
						// A non-expense depreciation account maps to BookAssetsDepreciation, and
						// the same holds for FIXED below.
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementBookAssetsDepreciation;
						break;
					case "DIRECTCOSTS":
						// For example, a DIRECTCOSTS account of Revenue class gives
						// CostOfGoodsSold, while one of Expense class gives OperatingExpenditure.
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementCostOfGoodsSold;
						break;
					case "EQUITY":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "EXPENSE":
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementRevenue;
						break;
					case "FIXED":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementBookAssetsDepreciation;
						break;
					case "LIABILITY":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "NONCURRENT":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "OTHERINCOME":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "OVERHEADS":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementRevenue;
						break;
					case "PREPAYMENT":
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementRevenue;
						break;
					case "REVENUE":
						// For revenue and sales types the expense class maps to IncomeStatementRevenue,
						// not IncomeStatementOperatingExpenditure, which is unlike every other case.
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementRevenue : AccountType.IncomeStatementRevenue;
						break;
					case "SALES":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementRevenue : AccountType.IncomeStatementRevenue;
						break;
					case "TERMLIAB":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "PAYGLIABILITY":
						// Payroll types without the Expense class map to SalariesAndWages, like
						// WAGESEXPENSE below.
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementSalariesAndWages;
						break;
					case "SUPERANNUATIONEXPENSE":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementRevenue;
						break;
					case "SUPERANNUATIONLIABILITY":
						acctypeRet = ( accclass == AccountClass.Expense ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
						break;
					case "WAGESEXPENSE":
						acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementSalariesAndWages;
						break;
					default:
						break;
				}
			}

			// The fallback guarantees a non-NoneOrOther result. Unknown or empty Type and SystemAccount
			// values map by class alone.
			if ( AccountType.NoneOrOther == acctypeRet )
			{
				acctypeRet = ( AccountClass.Expense == accclass ) ? AccountType.IncomeStatementOperatingExpenditure : AccountType.IncomeStatementOtherRevenue;
			}

			return acctypeRet;
		}
	}
}
