/*
 * Static helpers that turn Xero API report rows into plain values for report building. Each row is
 * reduced to its kind, heading, value text, account id and grouped flag. Xero account class
 * strings are mapped to and from AccountClass. Row kinds match case-insensitively, while account
 * classes match only exact uppercase text, and any unmapped class throws ArgumentException.
 */
using pelreFen;
using System;

using XeroApi.Model;
using XeroApi;
using Account = XeroApi.Model.Account;


namespace ixroVel
{
	internal class XeroReport
	{
		// Xero Specific Methods
		protected static void GetDynamicReportRowData(ReportRow reportRow, ref DynamicReportRowType dynreportrowtRow,
			out string strTitleOrHeading, out string strData, out string strAccountId,
			out bool fTitleOrHeadingFound, out bool fDataFound, out bool fAccountIdFound, out bool fRowIsGroupedAccountsRow)
		{
			// Every out value is reset first, so an unknown row type, or a row with fewer than two
			// cells, yields empty strings and false flags; Section rows give only their title.
			strTitleOrHeading = string.Empty;
			strData = string.Empty;
			strAccountId = string.Empty;

			fTitleOrHeadingFound = false;
			fDataFound = false;
			fAccountIdFound = false;
			fRowIsGroupedAccountsRow = false;

			dynreportrowtRow = _GetXeroDynamicReportRowType(reportRow.RowType);
			switch (dynreportrowtRow)
			{
				#region Add Titles (e.g. Currency, Title, Report, Description)
				case DynamicReportRowType.Section:
					strTitleOrHeading = reportRow.Title;
					fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);
					break;
				#endregion

				#region Add Rows and process Account Ids and RowHeadings where possible
				case DynamicReportRowType.Row:
				case DynamicReportRowType.SummaryRow: // Summary Rows are just summary rows - e.g. Total for a Section
					#region Proccess Cells - the Row should have 2 cells - one for Account / Row Title / Row Heading, and one for Data
					if (reportRow.Cells != null && reportRow.Cells.Length > 1)
					{
						ReportCell cell1 = reportRow.Cells[0];
						if (cell1 != null)
						{
							strTitleOrHeading = cell1.Value;
							fTitleOrHeadingFound = !string.IsNullOrEmpty(strTitleOrHeading);

							// A row counts as grouped only when its first cell has exactly two
							// attributes and the second has Id "groupID", matched
							// case-sensitively.
							if (cell1.Attributes != null && cell1.Attributes.Count == 2 && 
								cell1.Attributes[1].Id == "groupID")
								fRowIsGroupedAccountsRow = true;
						}
						ReportCell cell2 = reportRow.Cells[1];
						if (cell2 != null)
						{
                            strData = cell2.Value;
							fDataFound = !string.IsNullOrEmpty(strData);
						}

						if (fTitleOrHeadingFound)
						{
							// The account id is read only when both heading and value are present,
							// from the first cell's first attribute, and only if its Id is
							// "account" in any letter case.
							if (fDataFound && cell1.Attributes != null && cell1.Attributes.Count > 0)
							{
								// Get Account Id instead
								ReportCellAttribute reportcellatt = cell1.Attributes[0];
								if (reportcellatt != null)
								{
									if (reportcellatt.Id.ToUpper() == "ACCOUNT")
									{
										strAccountId = reportcellatt.Value;
										fAccountIdFound = !string.IsNullOrEmpty(strAccountId);
									}
								}
							}
						}
					}
					#endregion
					break;
				#endregion

				#region None or other - do nothing
				default:
					break;
					#endregion
			}
		}
		private static DynamicReportRowType _GetXeroDynamicReportRowType(string strXeroRowType)
		{
			if (String.IsNullOrEmpty(strXeroRowType))
			{
				return DynamicReportRowType.NoneOrOther;
			}

			// Upper-casing makes the match case-insensitive, so "summaryRow" maps to SummaryRow; a
			// null or empty type was already mapped to NoneOrOther above.
			switch (strXeroRowType.ToUpper())
			{
				case "ROW":
					return DynamicReportRowType.Row;
				case "SECTION":
					return DynamicReportRowType.Section;
				case "SUMMARYROW":
					return DynamicReportRowType.SummaryRow;
				default:
					return DynamicReportRowType.NoneOrOther;
			}
		}
		protected static AccountClass AccountClassFromXeroClass(string strXeroClass)
		{
			// Matches exact uppercase text only; "Asset", null or any unlisted class throws
			// ArgumentException.
			switch (strXeroClass)
			{
				case "ASSET":
					return AccountClass.Asset;
				case "EQUITY":
					return AccountClass.Equity;
				case "EXPENSE":
					return AccountClass.Expense;
				case "LIABILITY":
					return AccountClass.Liability;
				case "REVENUE":
					return AccountClass.Revenue;
				default:
					throw (new ArgumentException("Missing mapping for Xero class!"));
			}
		}
		/// <summary>
		/// Inverse of AccountClassFromXeroClass; NoneOrOther or any unmapped class throws.
		/// </summary>
		public static string XeroClassFromAccountClass(AccountClass accountclSource)
		{
			switch (accountclSource)
			{
				case AccountClass.Asset:
					return "ASSET";
				case AccountClass.Equity:
					return "EQUITY";
				case AccountClass.Expense:
					return "EXPENSE";
				case AccountClass.Liability:
					return "LIABILITY";
				case AccountClass.Revenue:
					return "REVENUE";
				default:
					throw (new ArgumentException("Missing mapping for Xero class!"));
			}
		}
	}
}
