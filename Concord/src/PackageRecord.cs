using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

[LookupName("_Rwiyfiy")]
[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class PackageRecord : RecordBase
{
	private string m_fnjName;

	private string m_fnjPublisher;

	private string m_fnjAuthor;

	private Version m_fnjAppVersion;

	private bool m_fnjIsActive;

	private int m_fnjPriority;

	private int m_fnjWeight;

	private string m_fnjSummary;

	/// <summary>
	/// Constructor.
	/// </summary>
	public PackageRecord(ILogWriter app) : base(app)
	{
		m_fnjName = String.Empty;
		Payload = String.Empty;
		m_fnjIsActive = false;
	}

	[Order(1)]
	[LookupName("_swiyfiy_ayx")]
	public string Name()
	{
		return m_fnjName;
	}

	[Order(1)]
	[LookupName("_swiyfiy_ayx")]
	public void Name(string val)
	{
		m_fnjName = val;
	}

	[Order(2)]
	[LookupName("")]
	public bool IsActive()
	{
		return m_fnjIsActive;
	}

	[Order(2)]
	[LookupName("")]
	public void IsActive(bool val)
	{
		m_fnjIsActive = val;
	}

	[Order(3)]
	[LookupName("")]
	public Version AppVersion()
	{
		return m_fnjAppVersion;
	}

	[Order(3)]
	[LookupName("")]
	public void AppVersion(Version val)
	{
		m_fnjAppVersion = val;
	}

	[Order(4)]
	[LookupName("")]
	public string Author()
	{
		return m_fnjAuthor;
	}

	[Order(4)]
	[LookupName("")]
	public void Author(string val)
	{
		m_fnjAuthor = val;
	}

	[Order(5)]
	[LookupName("")]
	public string Publisher()
	{
		return m_fnjPublisher;
	}

	[Order(5)]
	[LookupName("")]
	public void Publisher(string val)
	{
		m_fnjPublisher = val;
	}

	[Order(6)]
	[LookupName("_hkgunim_wu")]
	public int Priority()
	{
		return m_fnjPriority;
	}

	[Order(6)]
	[LookupName("_hkgunim_wu")]
	public void Priority(int val)
	{
		m_fnjPriority = val;
	}

	[Order(7)]
	[LookupName("")]
	public int Weight()
	{
		return m_fnjWeight;
	}

	[Order(7)]
	[LookupName("")]
	public void Weight(int val)
	{
		m_fnjWeight = val;
	}

	[Order(8)]
	[LookupName("_nfnlyu")]
	public string Summary()
	{
		return m_fnjSummary;
	}

	[Order(8)]
	[LookupName("_nfnlyu")]
	public void Summary(string val)
	{
		m_fnjSummary = val;
	}

	/// <summary>
	/// Retrieves the digital signature to associate with this object.
	/// </summary>
	/// <returns>The value assigned.</returns>
	[Order(9)]
	[LookupName("")]
	public string Body()
	{
		return Payload;
	}

	/// <summary>
	/// Sets the digital signature to associate with this object.
	/// </summary>
	/// <param name="val">The value to assign.</param>
	[Order(9)]
	[LookupName("")]
	public void Body(string val)
	{
		Payload = val;
	}
}
