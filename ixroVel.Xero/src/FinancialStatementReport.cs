/*
 * Holds one financial statement report: its statement type, periodicity, dates and term, plus an
 * ordered list of rows that each carry one numeric value per period. Rows are kept in two parallel
 * collections, the row objects and their identifiers at matching indices, and AddRow, GetRow,
 * ContainsRow and ClearRows keep the two in step. AddRowByAccountType is called once per incoming
 * row and period, with a ref to the last row it placed. It puts each row beside rows of the same
 * account type in ordinal heading order, or near the previously placed row, and writes that
 * period's value into it. TryToSetGroupedAccountsRowProperties then fills in types for grouped
 * rows that are still untyped.
 */
using pelreFen;
using System;
using System.Collections.ObjectModel;
using System.Linq;

namespace ixroVel
{
	internal class FinancialStatementReport : IFinancialStatementReport
	{
		/// <summary>
		/// Nothing is validated; the term is stored as given and becomes the column count of every
		/// row that AddRowByAccountType creates.
		/// </summary>
		public FinancialStatementReport(FinancialStatement financialStatementType, Periodicity setPeriodicity, DateTime startDate, DateTime endDate, int setTerm)
		{
			_finstatement = financialStatementType;
			_per = setPeriodicity;
			_dtStart = startDate;
			_dtEnd = endDate;
			_term = setTerm;
		}

		public FinancialStatement FinancialStatementType
		{
			get { return _finstatement; }
		}
		public Periodicity Periodicity
		{
			get { return _per; }
		}
		public DateTime StartDate
		{
			get { return _dtStart; }
		}
		public DateTime EndDate
		{
			get { return _dtEnd; }
		}
		public int Term
		{
			get { return _term; }
		}
		/// <summary>
		/// Wraps the live row list rather than copying it, so callers see later inserts but cannot
		/// add or remove rows; a new wrapper is made on each read.
		/// </summary>
		public ReadOnlyCollection<IFinancialStatementReportRow> Rows
		{
			get { return new ReadOnlyCollection<IFinancialStatementReportRow>(_rgfinsrRow); }
		}
		public void ClearRows()
		{
			// Both collections are cleared together so the identifier at each index keeps matching
			// the row at that index.
			_rgfinsrRow.Clear();
			_rgstrRowIdentifiers.Clear();
		}

		/// <summary>
		/// When the identifier is already present, the existing row is returned with its heading,
		/// position and grouped flag unchanged, so later periods reuse one row. Otherwise a row
		/// with ccolData zeroed columns is created. The before anchor wins over the after anchor,
		/// and an anchor not in the report is ignored. A null or empty identifier adds nothing and
		/// returns null.
		/// </summary>
		internal IFinancialStatementReportRow AddRow(string strIdentifier, 
			string strHeading, int ccolData, 
			bool fIsGroupedAccountsRow, 
			IFinancialStatementReportRow finsrrBefore,
			IFinancialStatementReportRow finsrrAfter)
		{
			IFinancialStatementReportRow finrow =  null;
			if (!string.IsNullOrEmpty(strIdentifier))
			{
				#region Try to find previously added row to add data to
				if (ContainsRow(strIdentifier))
				{
					finrow = GetRow(strIdentifier);
				}
				#endregion

				if (finrow == null)
				{
					finrow = new FinancialStatementReportRow(strIdentifier, strHeading, ccolData, fIsGroupedAccountsRow);
					// Insert new empty row in "before" ordinal position.
					int iOrdinal;
					if (finsrrBefore != null && _rgfinsrRow.Contains(finsrrBefore))
					{
						iOrdinal = _rgfinsrRow.IndexOf(finsrrBefore);
						_rgfinsrRow.Insert(iOrdinal, finrow);
						// The identifier goes in at the same index as the row, which keeps the
						// collections parallel for GetRow.
						_rgstrRowIdentifiers.Insert(iOrdinal, strIdentifier);
					}
					else if (finsrrAfter != null && _rgfinsrRow.Contains(finsrrAfter))
					{
						// Example: an anchor at index 2 gives index 3, directly below it; an
						// anchor that is last gives Count, the same as appending.
						iOrdinal = _rgfinsrRow.IndexOf(finsrrAfter) + 1;
						_rgfinsrRow.Insert(iOrdinal, finrow);
						_rgstrRowIdentifiers.Insert(iOrdinal, strIdentifier);
					}
					else
					{
						_rgfinsrRow.Add(finrow);
						_rgstrRowIdentifiers.Add(strIdentifier);
					}
				}
			}
			return finrow;
		}

		/// <summary>
		/// Places one row for one period and stores that period's value in it. A typed row goes
		/// among rows of its type in ordinal heading order. An untyped grouped row goes among the
		/// rows below the previously placed row, or before a typed first row. Anything else lands
		/// after the previous row or at the top. finsrrPriorAdded is read as the anchor and
		/// replaced with the row used, so consecutive calls chain.
		/// </summary>
		internal void AddRowByAccountType(AccountType accRow, AccountClass accountclRow, bool fRowIsGroupedAccountsRow,
			string strAccountId, string strTitleOrHeading, 
			string strData, int periodNumber, ref IFinancialStatementReportRow finsrrPriorAdded)
		{
			IFinancialStatementReportRow finrow = null;
			if (accRow != AccountType.NoneOrOther) // Get data from priorly added account row as group or summary row is to have same AccountType.
			{
				#region Find: bail out if not first row or matches found by account type, and else, check if can populated row is found before or after accountRow type, else add to end of report / document
				// Scans the headed rows of the same type; the new row goes before the first one
				// whose heading sorts after it ordinally, e.g. "Rent" passes "Advertising" and
				// lands before "Wages".
				IFinancialStatementReportRow finrowMatching = null;
				bool fRawRowFound = false;
				foreach (IFinancialStatementReportRow finrowRawRow in this.Rows)
				{
					if (finrowRawRow.AccountType == accRow && !string.IsNullOrEmpty(finrowRawRow.Heading))
					{
						finrowMatching = finrowRawRow;
						fRawRowFound = true;
						if (string.Compare(strTitleOrHeading, finrowRawRow.Heading, StringComparison.Ordinal) < 0)
						{
							finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, finrowRawRow, null);
							// Each insert is followed by break because Rows wraps the list being
							// enumerated, and continuing after an insert into it would throw.
							break;
						}
						else
							continue;
					}
					else if (fRawRowFound)
					{
						// This is the first row after the headed matches that is not itself one;
						// the contiguous rows just below it that share the type or are grouped are
						// collected, stopping at the first other row.
						int iIndexOfFirstRowFound = Rows.IndexOf(finrowRawRow);
						int cRows = Rows.Count;
						Collection<IFinancialStatementReportRow> rgFinrows = new Collection<IFinancialStatementReportRow>();
						bool fRowTypeMatchFound = false;
						IFinancialStatementReportRow finrowCandidate = null;
						if (iIndexOfFirstRowFound < cRows - 1)
						{
							for (int iit = iIndexOfFirstRowFound + 1; iit <= cRows - 1; iit++)
							{
								finrowCandidate = Rows[iit];
								if (finrowCandidate != null && (finrowCandidate.AccountType == accRow || finrowCandidate.IsGroupedAccountsRow))
								{
									rgFinrows.Add(finrowCandidate);
									if (finrowCandidate.AccountType == accRow)
										fRowTypeMatchFound = true;
								}
								else
									break;
							}
						}
						// The new row is placed inside that run only if it holds a row of the
						// wanted type, and it takes that neighbour's type, class and subclass;
						// either way the outer scan ends here.
						if (fRowTypeMatchFound)
						{
							foreach(IFinancialStatementReportRow finRow in rgFinrows)
							{
								if (string.Compare(strTitleOrHeading, finRow.Heading, StringComparison.Ordinal) < 0)
								{
									finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, finRow, null);
									accRow = finRow.AccountType;
									accountclRow = finRow.AccountClassType;
									finrow.AccountSubClassType = finRow.AccountSubClassType;
									break;
								}
							}
							if (finrow == null)
							{
								// No heading in the run sorted later, so the row goes directly
								// after the run's last row.
								finrowMatching = rgFinrows[rgFinrows.Count - 1];
								if (finrowMatching != null)
								{
									finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, null, finrowMatching);
									accRow = finrowMatching.AccountType;
									accountclRow = finrowMatching.AccountClassType;
									finrow.AccountSubClassType = finrowMatching.AccountSubClassType;
								}
							}
						}
						break;
					}
				}
				// Every headed match sorted before the new heading and no run placed it, so it
				// goes directly after the last headed match.
				if (finrow == null && finrowMatching != null && Rows.Count > 0)
				{
					finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, null, finrowMatching);
				}
				#endregion
			}
			else if (fRowIsGroupedAccountsRow && finsrrPriorAdded != null)
			{
				#region Need to add Grouped Account Row
				// An untyped grouped row borrows the type of the row placed just before it and is
				// ordered by heading within the contiguous run below it. accRow and accountclRow
				// are reassigned so the final step stores the neighbour's type on the new row.
				AccountType acc = finsrrPriorAdded.AccountType;

				// Now find match of where row should be added before or after
				int iIndexOfFinsrrPriorAdded = Rows.IndexOf(finsrrPriorAdded);
				int cRows = Rows.Count;
				Collection<IFinancialStatementReportRow> rgFinrows = new Collection<IFinancialStatementReportRow>();
				bool fRowTypeMatchFound = false;
				IFinancialStatementReportRow finrowMatch = null;
				if (iIndexOfFinsrrPriorAdded < cRows - 1)
				{
					for (int iit = iIndexOfFinsrrPriorAdded + 1; iit <= cRows - 1; iit++)
					{
						finrowMatch = Rows[iit];
						if (finrowMatch != null && (finrowMatch.AccountType == acc || finrowMatch.IsGroupedAccountsRow))
						{
							rgFinrows.Add(finrowMatch);
							if (finrowMatch.AccountType == acc)
								fRowTypeMatchFound = true;
						}
						else
							break;
					}
				}
				if (fRowTypeMatchFound)
				{
					foreach (IFinancialStatementReportRow finRow in rgFinrows)
					{
						if (string.Compare(strTitleOrHeading, finRow.Heading, StringComparison.Ordinal) < 0)
						{
							finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, finRow, null);
							accRow = finRow.AccountType; // Set
							accountclRow = finRow.AccountClassType;
							finrow.AccountSubClassType = finRow.AccountSubClassType; // Set
							break;
						}
					}
					if (finrow == null)
					{
						IFinancialStatementReportRow finrowLast = null;
						finrowLast = rgFinrows[rgFinrows.Count - 1];
						if (finrowLast != null)
						{
							finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, null, finrowLast);
							accRow = finrowLast.AccountType; // Set
							accountclRow = finrowLast.AccountClassType;
							finrow.AccountSubClassType = finrowLast.AccountSubClassType; // Set
						}
					}
				}
				#endregion
			}
			else if (fRowIsGroupedAccountsRow && Rows != null && Rows.Count > 0)
			{
				// With no prior row, a grouped row goes before the first row and takes its type,
				// but only when that first row is typed.
				IFinancialStatementReportRow finrowFirstIfNotBlank = Rows[0];
				if (finrowFirstIfNotBlank != null && finrowFirstIfNotBlank.AccountType != AccountType.NoneOrOther)
				{
					finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, finrowFirstIfNotBlank, null);
					accRow = finrowFirstIfNotBlank.AccountType; // Set
					accountclRow = finrowFirstIfNotBlank.AccountClassType;
					finrow.AccountSubClassType = finrowFirstIfNotBlank.AccountSubClassType; // Set
				}
			}

			#region If still can't work out where the row data should go, put it after the prior added row or at the start
			// Fallback when no placement happened: directly after the prior row, otherwise before
			// the first row; in an empty report AddRow gets no anchor and appends.
			if (finrow == null)
			{
				// Really unsure where to put Row...
				if (finsrrPriorAdded != null)
				{
					finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, null, finsrrPriorAdded);
				}
				else
				{
					IFinancialStatementReportRow finrowFirst = null;
					if (Rows.Count > 0)
					{
						finrowFirst = Rows[0];
					}
					finrow = this.AddRow(strAccountId, strTitleOrHeading, this.Term, fRowIsGroupedAccountsRow, finrowFirst, null);
				}
			}
			#endregion

			#region Add Data into row created
			if (finrow != null)
			{
				// These are the caller's values unless a neighbour's type and class were copied in
				// above.
				finrow.AccountType = accRow;
				finrow.AccountClassType = accountclRow;
				// periodNumber is 1-based: with Term 12 and period 3 the value lands in Data[2]; a
				// period beyond the column count is dropped.
				if (finrow.Data.Length > 0 && periodNumber <= finrow.Data.Length)
				{
					// Convert to double
					finrow.Data[periodNumber - 1] = DoubleFromString(strData);
				}
				finsrrPriorAdded = finrow; // Keep track of row just prior to row to add so that row can be added someplace
			}
			#endregion
		}

		/// <summary>
		/// Gives a type, class and subclass to grouped rows still NoneOrOther. Typed rows pass nothing
		/// to each other. A grouped row copies from the next row with the same type as the row
		/// above it. Failing that, if it is last, it copies from the row above. Otherwise it copies
		/// from the first non-grouped row below.
		/// </summary>
		internal void TryToSetGroupedAccountsRowProperties()
		{
			// Needs at least two rows; a single-row report is left as it is.
			if (Rows != null && Rows.Count > 1)
			{
				IFinancialStatementReportRow finrowPrior = null;
				// Only row properties change here, never the list, so the enumeration over Rows is
				// not disturbed.
				foreach (IFinancialStatementReportRow finrow in Rows)
				{
					if (finrow.IsGroupedAccountsRow && finrow.AccountType == AccountType.NoneOrOther)
					{
						bool fFoundAndSetGroupedRowProps = false;
						// finrowPrior is the row just above, including a grouped row set earlier
						// in this pass, so a type can carry down a chain of grouped rows.
						if (finrowPrior != null && finrowPrior.AccountType != AccountType.NoneOrOther)
						{
							AccountType accType = finrowPrior.AccountType;
							int iIndexOfFinrow = Rows.IndexOf(finrow);
							int cRows = Rows.Count;
							IFinancialStatementReportRow finrowMatch = null;
							if (iIndexOfFinrow < cRows - 1)
							{
								for (int iit = iIndexOfFinrow + 1; iit <= cRows - 1; iit++)
								{
									finrowMatch = Rows[iit];
									// Takes the first row of the prior's type in the contiguous
									// run below of that type or grouped rows; any other row ends
									// the scan with nothing set.
									if (finrowMatch != null && (finrowMatch.AccountType == accType || finrowMatch.IsGroupedAccountsRow))
									{
										if (finrowMatch.AccountType == accType)
										{
											finrow.AccountType = finrowMatch.AccountType;
											finrow.AccountClassType = finrowMatch.AccountClassType;
											finrow.AccountSubClassType = finrowMatch.AccountSubClassType;
											fFoundAndSetGroupedRowProps = true;
											break;
										}
									}
									else
										break;
								}
							}
							else
							{
								// Use row before
								finrow.AccountType = finrowPrior.AccountType;
								finrow.AccountClassType = finrowPrior.AccountClassType;
								finrow.AccountSubClassType = finrowPrior.AccountSubClassType;
								fFoundAndSetGroupedRowProps = true;
							}
						}
						// Reached when the row above is untyped or the run below held no row of
						// its type; copies from the first non-grouped row below, and if that row
						// is untyped nothing changes.
						if (!fFoundAndSetGroupedRowProps)
						{
							int iIndexOfFinrow = Rows.IndexOf(finrow);
							int cRows = Rows.Count;
							IFinancialStatementReportRow finrowMatch = null;
							if (iIndexOfFinrow < cRows - 1)
							{
								for (int iit = iIndexOfFinrow + 1; iit <= cRows - 1; iit++)
								{
									finrowMatch = Rows[iit];
									if (finrowMatch != null)
									{
										if (!finrowMatch.IsGroupedAccountsRow)
										{
											if (finrowMatch.AccountType != AccountType.NoneOrOther)
											{
												finrow.AccountType = finrowMatch.AccountType;
												finrow.AccountClassType = finrowMatch.AccountClassType;
												finrow.AccountSubClassType = finrowMatch.AccountSubClassType;
											}
											break;
										}
									}
									else
										break;
								}
							}
						}
					}
					finrowPrior = finrow;
				}
			}
		}

		/// <summary>
		/// Finds the position in the identifier list and returns the row at the same index, or null
		/// when absent.
		/// </summary>
		public IFinancialStatementReportRow GetRow(string strIdentifier)
		{
			if (!ContainsRow(strIdentifier))
				return null;
			else
			{
				return _rgfinsrRow[_rgstrRowIdentifiers.IndexOf(strIdentifier)];
			}
		}
		public bool ContainsRow(string strIdentifier)
		{
			bool fContains = false;
			if (!string.IsNullOrEmpty(strIdentifier))
			{
				// The count check guards the parallel-index rule; if the collections ever differed
				// in length, every lookup would report absent.
				if (_rgfinsrRow.Count > 0 &&
					_rgstrRowIdentifiers.Count() == _rgfinsrRow.Count())
				{
					fContains = _rgstrRowIdentifiers.Contains(strIdentifier);
				}
			}
			return fContains;
		}
		public static double DoubleFromString(string strNumericalData)
		{
			// TryParse uses the current culture and leaves 0 on failure, so an empty or unparsable
			// value is stored as 0; e.g. "1,234.50" reads as 1234.5 under a culture with comma
			// grouping.
			double sdolResult;
			double.TryParse(strNumericalData, out sdolResult); // It should never try to parse a non-numeric string - hopefully
			return sdolResult;
		}

		private readonly FinancialStatement _finstatement = FinancialStatement.NoneOrOther;
		private readonly Periodicity _per;
		private readonly DateTime _dtStart = DateTime.MinValue;
		private readonly DateTime _dtEnd = DateTime.MinValue;
		private readonly int _term = 0;
		/// <summary>
		/// Rows in report order; _rgstrRowIdentifiers holds each row's identifier at the same
		/// index.
		/// </summary>
		private readonly Collection<IFinancialStatementReportRow> _rgfinsrRow = new Collection<IFinancialStatementReportRow>();
		private readonly Collection<string> _rgstrRowIdentifiers = new Collection<string>();
	}

	/// <summary>
	/// One report line: identifier, heading, grouped flag and column count are fixed at
	/// construction, while type, class and subclass start as NoneOrOther and are assigned during
	/// placement.
	/// </summary>
	internal class FinancialStatementReportRow : IFinancialStatementReportRow
	{
		public FinancialStatementReportRow(string strIdentifierSet, string strHeadingSet, int ccolData, bool fIsGroupedAccountsRow)
		{
			_strIdentifier = strIdentifierSet;
			_strHeading = strHeadingSet;
			// One zero-filled value per period; AddRowByAccountType passes the report's Term as
			// the count.
			_rgsdData = new double[ccolData];
			_fIsGroupedAccountsRow = fIsGroupedAccountsRow;
		}

		public string Identifier
		{
			get { return _strIdentifier; }
		}
		public string Heading
		{
			get { return _strHeading; }
		}
		/// <summary>
		/// Returns the array itself, so writes through Data change the row; period values are
		/// stored this way.
		/// </summary>
		public Double[] Data
		{
			get { return _rgsdData; }
		}
		public bool IsGroupedAccountsRow
		{
			get { return _fIsGroupedAccountsRow; }
		}
		public AccountType AccountType
		{
			get { return _acc; }
			set { _acc = value; }
		}
		public AccountClass AccountClassType
		{
			get { return _accountcl; }
			set { _accountcl = value; }
		}
		public AccountSubClass AccountSubClassType
		{
			get { return _accountsubcl; }
			set { _accountsubcl = value; }
		}

		#region Helper Methods
		/// <summary>
		/// Appends the heading to a fixed prefix; rows with the same heading, or with none,
		/// therefore share one identifier and AddRow merges them into one row.
		/// </summary>
		public static string GetNonAccountRowIdentifier(string strRowTitleOrHeading)
		{
			string strNonAccountRowIdentifier = "NonAccountRow|!@#$%^&*()|";
			if (!string.IsNullOrEmpty(strRowTitleOrHeading))
				strNonAccountRowIdentifier += strRowTitleOrHeading;
			return strNonAccountRowIdentifier;
		}
		#endregion

		private readonly string _strIdentifier = string.Empty;
		private readonly string _strHeading = string.Empty;
		private readonly Double[] _rgsdData;
		private readonly bool _fIsGroupedAccountsRow;
		private AccountType _acc = AccountType.NoneOrOther;
		private AccountClass _accountcl = AccountClass.NoneOrOther;
		private AccountSubClass _accountsubcl = AccountSubClass.NoneOrOther;
	}
}
