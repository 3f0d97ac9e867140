// Stand-in for the API part of XeroAPI.Net (Repository, reports, accounts, exceptions), which the package
// registry does not serve. Only the types and members that the Xero plug-in (ixroVel.Xero) calls are here.
// It does the real work: signed GET requests to XeroApiEndpoints.CoreApiBaseUri and parsing of the XML replies.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Xml.Linq;
using DevDefined.OAuth.Consumer;
using XeroApi.Exceptions;
using XeroApi.Model;
using XeroApi.Model.Reporting;
using XeroApi.OAuth;

namespace XeroApi
{
	public class Repository
	{
		public Repository(IOAuthSession session)
		{
			_session = (XeroApiPublicSession)session;
			Reports = new ReportRepository(this);
		}

		/// <summary>All accounts of the organisation, fetched (GET Accounts) when enumerated.</summary>
		public IEnumerable<Account> Accounts
		{
			get { return _GetAccounts(); }
		}

		public ReportRepository Reports { get; private set; }

		private IEnumerable<Account> _GetAccounts()
		{
			foreach (var x in Get("Accounts").Elements("Accounts").Elements("Account"))
			{
				yield return new Account
				{
					AccountID = new Guid((string)x.Element("AccountID")),
					Code = (string)x.Element("Code"),
					Name = (string)x.Element("Name"),
					Status = (string)x.Element("Status"),
					Type = (string)x.Element("Type"),
					TaxType = (string)x.Element("TaxType"),
					Class = (string)x.Element("Class"),
					CurrencyCode = (string)x.Element("CurrencyCode"),
					ReportingCode = (string)x.Element("ReportingCode"),
					ReportingCodeName = (string)x.Element("ReportingCodeName"),
					SystemAccount = (string)x.Element("SystemAccount"),
				};
			}
		}

		/// <summary>
		/// GETs a path of the API and returns the root of its XML reply. A 400 reply holding an ApiException
		/// throws ApiException; any other reply but 200 throws ApiResponseException.
		/// </summary>
		internal XElement Get(string pathAndQuery)
		{
			string content;
			var status = _session.Get(new Uri(XeroApiEndpoints.CoreApiBaseUri, pathAndQuery), out content);
			if (status == HttpStatusCode.OK)
				return XElement.Parse(content);
			if (status == HttpStatusCode.BadRequest && content.Contains("<ApiException"))
				throw new ApiException((string)XElement.Parse(content).Element("Message"));
			throw new ApiResponseException("The API answered " + (int)status + " " + status + " to " + pathAndQuery, new ConsumerResponse(content));
		}

		private readonly XeroApiPublicSession _session;
	}

	public class ReportRepository
	{
		internal ReportRepository(Repository repository)
		{
			_repository = repository;
		}

		/// <summary>GET Reports/{name} with the report's parameters; the first Report of the reply.</summary>
		public Report RunDynamicReport<T>(T report) where T : DynamicReportBase
		{
			var x = _repository.Get("Reports/" + report.Name + "?" + string.Join("&", report.Parameters.Select(kv => kv.Key + "=" + Uri.EscapeDataString(kv.Value))));
			var reportElement = x.Elements("Reports").Elements("Report").FirstOrDefault();
			return reportElement == null ? null : new Report { Rows = _ParseRows(reportElement) };
		}

		private static ReportRow[] _ParseRows(XElement parent)
		{
			var rows = parent.Element("Rows");
			if (rows == null)
				return null;
			return rows.Elements("Row").Select(r => new ReportRow
			{
				RowType = (string)r.Element("RowType"),
				Title = (string)r.Element("Title"),
				Cells = r.Element("Cells") == null ? null : r.Element("Cells").Elements("Cell").Select(c => new ReportCell
				{
					Value = (string)c.Element("Value"),
					Attributes = c.Element("Attributes") == null ? null : c.Element("Attributes").Elements("Attribute")
						.Select(a => new ReportCellAttribute { Id = (string)a.Element("Id"), Value = (string)a.Element("Value") }).ToList(),
				}).ToArray(),
				Rows = _ParseRows(r),
			}).ToArray();
		}

		private readonly Repository _repository;
	}

	/// <summary>The status and body of a reply, as handed on by ApiResponseException.</summary>
	public class ConsumerResponse
	{
		public ConsumerResponse(string content)
		{
			Content = content;
		}
		public string Content { get; private set; }
	}
}

namespace XeroApi.Exceptions
{
	/// <summary>A reply other than 200 that is not an ApiException (e.g. a rate limit or a server error).</summary>
	public class ApiResponseException : Exception
	{
		public ApiResponseException(string message, ConsumerResponse consumerResponse) : base(message)
		{
			ConsumerResponse = consumerResponse;
		}
		public ConsumerResponse ConsumerResponse { get; private set; }
	}
}

namespace XeroApi.Model
{
	/// <summary>An error that the API reports in an ApiException element.</summary>
	public class ApiException : Exception
	{
		public ApiException(string message) : base(message) { }
	}

	public class Account
	{
		public Guid AccountID { get; set; }
		public string Code { get; set; }
		public string Name { get; set; }
		public string Status { get; set; }
		public string Type { get; set; }
		public string TaxType { get; set; }
		public string Class { get; set; }
		public string CurrencyCode { get; set; }
		public string ReportingCode { get; set; }
		public string ReportingCodeName { get; set; }
		public string SystemAccount { get; set; }
	}

	public class Report
	{
		public ReportRow[] Rows { get; set; }
	}

	public class ReportRow
	{
		public string RowType { get; set; }
		public string Title { get; set; }
		public ReportCell[] Cells { get; set; }
		public ReportRow[] Rows { get; set; }
	}

	public class ReportCell
	{
		public string Value { get; set; }
		public List<ReportCellAttribute> Attributes { get; set; }
	}

	public class ReportCellAttribute
	{
		public string Id { get; set; }
		public string Value { get; set; }
	}
}

namespace XeroApi.Model.Reporting
{
	public abstract class DynamicReportBase
	{
		internal abstract string Name { get; }
		internal abstract IDictionary<string, string> Parameters { get; }

		internal static string FormatDate(DateTime date)
		{
			return date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
		}
	}

	public class ProfitAndLossReport : DynamicReportBase
	{
		public ProfitAndLossReport(DateTime fromDate, DateTime toDate)
		{
			_from = fromDate;
			_to = toDate;
		}
		internal override string Name { get { return "ProfitAndLoss"; } }
		internal override IDictionary<string, string> Parameters
		{
			get { return new Dictionary<string, string> { { "fromDate", FormatDate(_from) }, { "toDate", FormatDate(_to) } }; }
		}
		private readonly DateTime _from, _to;
	}

	public class BalanceSheetReport : DynamicReportBase
	{
		public BalanceSheetReport(DateTime date)
		{
			_date = date;
		}
		internal override string Name { get { return "BalanceSheet"; } }
		internal override IDictionary<string, string> Parameters
		{
			get { return new Dictionary<string, string> { { "date", FormatDate(_date) } }; }
		}
		private readonly DateTime _date;
	}
}
