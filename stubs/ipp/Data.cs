// Stand-in for Intuit's IPP .NET SDK (QuickBooks Online API v3): the data classes and enums that the
// QuickBooks plug-in (ixroVel) reads, filled from the XML replies of the accounting API.
using System.Xml.Serialization;

namespace Intuit.Ipp.Data
{
    public static class Ns
    {
        public const string V3 = "http://schema.intuit.com/finance/v3";
    }

    [XmlType(Namespace = Ns.V3)]
    public class Account
    {
        public string Id { get; set; }
        public AccountClassificationEnum Classification { get; set; }
        public AccountTypeEnum AccountType { get; set; }
        public string AccountSubType { get; set; }
    }

    public enum AccountClassificationEnum { Asset, Equity, Expense, Liability, Revenue }

    public enum AccountTypeEnum
    {
        Bank,
        [XmlEnum("Other Current Asset")] OtherCurrentAsset,
        [XmlEnum("Fixed Asset")] FixedAsset,
        [XmlEnum("Other Asset")] OtherAsset,
        [XmlEnum("Accounts Receivable")] AccountsReceivable,
        Equity,
        Expense,
        [XmlEnum("Other Expense")] OtherExpense,
        [XmlEnum("Cost of Goods Sold")] CostofGoodsSold,
        [XmlEnum("Accounts Payable")] AccountsPayable,
        [XmlEnum("Credit Card")] CreditCard,
        [XmlEnum("Long Term Liability")] LongTermLiability,
        [XmlEnum("Other Current Liability")] OtherCurrentLiability,
        Income,
        [XmlEnum("Other Income")] OtherIncome,
        [XmlEnum("Non-Posting")] NonPosting
    }

    public class Report
    {
        public Row[] Rows { get; set; }
    }

    public class Rows
    {
        public Row[] Row { get; set; }
    }

    public enum RowTypeEnum { Section, Data }

    /// <summary>One report row; AnyIntuitObjects holds its Header, Rows, Summary and ColData[] in document order.</summary>
    public class Row
    {
        public RowTypeEnum type { get; set; }
        public string group { get; set; }
        public object[] AnyIntuitObjects { get; set; }
    }

    public class Header
    {
        public ColData[] ColData { get; set; }
    }

    public class Summary
    {
        public ColData[] ColData { get; set; }
    }

    public class ColData
    {
        public string value { get; set; }
        public string id { get; set; }
    }
}
