Imports System.Drawing
Imports System.Runtime.InteropServices

#Region "Enums"

''' <summary>
''' NoneOrOther is -1 in each enum so the real members start at 0.
''' </summary>
Public Enum FinancialStatement
    NoneOrOther = -1
    Income
    BalanceSheet
    CashFlow
End Enum

Public Enum Periodicity
    NoneOrOther = -1
    Annual
    SemiAnnual
    Quarterly
    Monthly
    Weekly
End Enum

''' <summary>
''' Even values are the plain periodicities and odd values add history and forecast. Integer
''' division by 2 gives the matching Periodicity value, e.g. QuarterlyHistoricalAndForecast = 5, and
''' 5 \ 2 = 2 = Periodicity.Quarterly. This holds only while both enums keep their present order.
''' </summary>
Public Enum ExtendedPeriodicity
    NoneOrOther = -1
    Annual                      '= 0
    AnnualHistoricalAndForecast '= 1
    SemiAnnual                  '= 2
    SemiAnnualHistoricalAndForecast '= 3
    Quarterly                       '= 4
    QuarterlyHistoricalAndForecast  '= 5
    Monthly                         '= 6
    MonthlyHistoricalAndForecast    '= 7
    Weekly                      '= 8
    WeeklyHistoricalAndForecast '= 9
End Enum

Public Enum Denomination
    NoneOrOther = -1
    Currency
    Thousands
    Millions
    Billions
End Enum

Public Enum AccountClass
    NoneOrOther = -1
    Asset
    Equity
    Expense
    Liability
    Revenue
End Enum

Public Enum AccountSubClass
    NoneOrOther = -1
    CurrentAsset
    NonCurrentAsset
    CurrentLiability
    NonCurrentLiability
    Equity
End Enum

''' <summary>
''' First and Last alias the ends of the range (0 and 62), so a loop from First to Last visits every
''' tagged type and skips NoneOrOther. A new member added after 62 must also move Last. Since First
''' and IncomeStatementRevenue share 0, ToString on that value may give either name.
''' </summary>
Public Enum AccountType
    NoneOrOther = -1
    First = 0
    ''' <summary>
    ''' Income statement types hold 0 to 21.
    ''' </summary>
    [IncomeStatementRevenue] = 0
    [IncomeStatementCostOfGoodsSold] = 1
    [IncomeStatementGrossMargin] = 2
    [IncomeStatementOtherRevenue] = 3
    [IncomeStatementSalariesAndWages] = 4
    [IncomeStatementProvisionForAnnualLeave] = 5
    [IncomeStatementProvisionForLongServiceLeave] = 6
    [IncomeStatementPayrollTax] = 7
    [IncomeStatementOperatingExpenditure] = 8
    [IncomeStatementOtherOperatingExpenditure] = 9
    [IncomeStatementNetOperatingExpenses] = 10
    [IncomeStatementEBITDA] = 11
    [IncomeStatementBookAssetsDepreciation] = 12
    [IncomeStatementBookIntangiblesAmortization] = 13
    [IncomeStatementTotalDepreciationAndAmortization] = 14
    [IncomeStatementEBIT] = 15
    [IncomeStatementInterestOnCash] = 16
    [IncomeStatementDebtInterestExpense] = 17
    [IncomeStatementNetInterestExpense] = 18
    [IncomeStatementNetProfitBeforeTax] = 19
    [IncomeStatementTaxExpense] = 20
    [IncomeStatementNetProfitAfterTax] = 21
    ''' <summary>
    ''' Balance sheet types hold 22 to 62.
    ''' </summary>
    [BalanceSheetCashOpeningBalance] = 22
    [BalanceSheetChangeInCash] = 23
    [BalanceSheetCashClosingBalance] = 24
    [BalanceSheetTradeDebtors] = 25
    [BalanceSheetInventory] = 26
    [BalanceSheetOtherCurrentAssets] = 27
    [BalanceSheetTotalCurrentAssets] = 28
    [BalanceSheetBookAssets] = 29
    [BalanceSheetBookIntangibles] = 30
    [BalanceSheetDeferredTaxAssets] = 31
    [BalanceSheetOtherNonCurrentAssets] = 32
    [BalanceSheetTotalNonCurrentAssets] = 33
    [BalanceSheetTotalAssets] = 34
    [BalanceSheetTradeCreditors] = 35
    [BalanceSheetInventoryPayables] = 36
    [BalanceSheetCapitalPayables] = 37
    [BalanceSheetSalariesAndWagesTaxesWithheld] = 38
    [BalanceSheetRetirementContributionsWithheld] = 39
    [BalanceSheetPayrollTaxPayable] = 40
    [BalanceSheetEmploymentPayables] = 41
    [BalanceSheetGSTPayable] = 42
    [BalanceSheetCorporateTaxPayable] = 43
    [BalanceSheetDebtInterestPayable] = 44
    [BalanceSheetOrdinaryEquityDividendsPayable] = 45
    [BalanceSheetOtherCurrentLiabilities] = 46
    [BalanceSheetTotalCurrentLiabilities] = 47
    [BalanceSheetProvisionForAnnualLeave] = 48
    [BalanceSheetProvisionForLongServiceLeave] = 49
    [BalanceSheetDebt] = 50
    [BalanceSheetDeferredTaxLiabilities] = 51
    [BalanceSheetOtherNonCurrentLiabilities] = 52
    [BalanceSheetTotalNonCurrentLiabilities] = 53
    [BalanceSheetTotalLiabilities] = 54
    [BalanceSheetOrdinaryEquity] = 55
    [BalanceSheetOtherEquity] = 56
    [BalanceSheetCurrentYearEarnings] = 57
    [BalanceSheetRetainedProfitsOpeningBalance] = 58
    [BalanceSheetNetProfitAfterTax] = 59
    [BalanceSheetDividendsDeclared] = 60
    [BalanceSheetRetainedProfitsClosingBalance] = 61
    [BalanceSheetTotalEquity] = 62
    Last = 62
End Enum

#End Region

#Region "Interfaces"

''' <summary>
''' An add-in signs in through CreateConnection and AuthorizeConnection before any report is
''' fetched.
''' </summary>
Public Interface IPlugin

    ''' <summary>
    ''' Returns the name of the plugin.
    ''' </summary>
    ''' <returns>Name of the plugin's target endpoint.</returns>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Returns the endpoint of the plugin.
    ''' </summary>
    ''' <returns>Web address of the target endpoint.</returns>
    ReadOnly Property EndpointUrl As String

    ''' <summary>
    ''' Returns the plugin image.
    ''' </summary>
    ''' <returns>Plugin icon image.</returns>
    ReadOnly Property Icon As Image

    ''' <summary>
    ''' Stub out a plugin account in BRS Pro.
    ''' </summary>
    ''' <param name="strUserKey">The key identifier for this user.</param>
    ''' <param name="strLicenceKey">The licence key for this plugin.</param>
    Sub CreateConnection(ByVal strUserKey As String, ByVal strLicenceKey As String, <Out()> ByRef fCodeRequired As Boolean)

    ''' <summary>
    ''' Authorize the use of the plugin for the endpoint.
    ''' </summary>
    ''' <param name="strVerificationCode">The verification code for the plugin.</param>
    ''' <returns>Return TRUE if successful. FALSE if the plugin requires authorization.</returns>
    Function AuthorizeConnection(ByVal strVerificationCode As String) As Boolean

    ''' <summary>
    ''' Reset the plugin to a new state.
    ''' </summary>
    Sub Reset()

#Region "P&L"

    ''' <summary>
    ''' Gets all the income statment reports that have been retrieved from the API.
    ''' </summary>
    ReadOnly Property Reports() As ObjectModel.ReadOnlyCollection(Of IFinancialStatementReport)

    ''' <summary>
    ''' Clears all income statement reports that have been retrieved. 
    ''' </summary>
    Sub ClearReports()

    ''' <summary>
    ''' Retrieve the report.
    ''' </summary>
    ''' <param name="per">The periodicity.</param>
    ''' <param name="dtStart">The start date.</param>
    ''' <param name="dtEnd">The end date.</param>
    ''' <returns>Returns an uninitialized report to be populated via AddProfitAndLossReportData.</returns>
    Function InitializeProfitAndLossReport(ByVal per As Periodicity, ByVal dtStart As Date, ByVal dtEnd As Date, ByVal termNumber As Integer) As IFinancialStatementReport

    ''' <summary>
    ''' Retrieve the data that corresponds to the dates.
    ''' </summary>
    ''' <param name="finstatementreportPnL">An initialized report as returned by InitializeProfitAndLossReport</param>
    ''' <param name="dtPeriodStart">Specific start date for the data.</param>
    ''' <param name="dtPeriodEnd">Specific end date for the data.</param>
    ''' <returns>Return TRUE if plugin has retrieved the data.</returns>
    Function AddProfitAndLossReportData(ByVal finstatementreportPnL As IFinancialStatementReport, _
                                        ByVal dtPeriodStart As Date, ByVal dtPeriodEnd As Date, ByVal periodNumber As Integer) As Boolean

#End Region

#Region "Balance Sheet"

    ''' <summary>
    ''' A balance sheet is taken at one date, unlike the start and end pair of the profit-and-loss
    ''' report. It follows the same order: initialise first, then add data.
    ''' </summary>
    Function InitializeBalanceSheetReport(ByVal per As Periodicity, ByVal dtBalanceSheet As Date, ByVal termNumber As Integer) As IFinancialStatementReport

    ''' <summary>
    ''' The report passed in should be one returned by InitializeBalanceSheetReport.
    ''' </summary>
    Function AddBalanceSheetReportData(ByVal finstatementreportBal As IFinancialStatementReport, _
                                       ByVal dtBalanceSheet As Date, ByVal periodNumber As Integer) As Boolean

#End Region

End Interface

''' <summary>
''' Instances come from the Initialize methods and are filled by the Add methods. Callers only read
''' them.
''' </summary>
Public Interface IFinancialStatementReport

    ReadOnly Property FinancialStatementType() As FinancialStatement

    ReadOnly Property Periodicity() As Periodicity

    ReadOnly Property StartDate() As Date

    ReadOnly Property EndDate() As Date

    ReadOnly Property Term() As Integer

    ReadOnly Property Rows() As System.Collections.ObjectModel.ReadOnlyCollection(Of IFinancialStatementReportRow)

    ''' <summary>
    ''' Identifier is the key for ContainsRow and GetRow.
    ''' </summary>
    Function ContainsRow(ByVal strIdentifier As String) As Boolean

    Function GetRow(ByVal strIdentifier As String) As IFinancialStatementReportRow

End Interface

Public Interface IFinancialStatementReportRow

    ReadOnly Property Identifier() As String

    ReadOnly Property Heading As String

    ReadOnly Property Data() As Double()

    ReadOnly Property IsGroupedAccountsRow As Boolean

    ''' <summary>
    ''' Unlike the other members, the type, class and subclass can be set, so rows can be tagged
    ''' after retrieval.
    ''' </summary>
    Property AccountType As AccountType

    Property AccountClassType As AccountClass

    Property AccountSubClassType As AccountSubClass

End Interface

#End Region

#Region "Exceptions"

''' <summary>
''' General add-in failure. The inner-exception overload always carries a fixed generic message.
''' </summary>
Public Class PluginApiException
    Inherits Exception

    Sub New(ByVal innerException As Exception)
        MyBase.New("There was an unknown exception with this plugin.", innerException)
    End Sub

    Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

End Class

''' <summary>
''' The inner-exception overload always reports a rate-limit message whatever the cause. Use the
''' string overload for other response failures.
''' </summary>
Public Class PluginApiResponseException
    Inherits Exception

    Sub New(ByVal innerException As Exception)
        MyBase.New("Maximum data rate limit exceeded. Try again later.", innerException)
    End Sub

    Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

End Class

#End Region
