using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
[LookupName("_WyzmnkyUmzmnl")]
internal sealed class ItemRecord : RecordBase
{
	private string m_fnjCaption;

	private int m_fnjWidth;

	private int m_fnjHeight;

	private DateTime m_fnjTimestamp;

	private string m_fnjCode;

	private bool m_fnjIsVisible;

	private string m_fnjTag;

	public ItemRecord(ILogWriter app) : base(app) { }

	[Order(1)]
	[LookupName("_wu")]
	public int Position()
	{
		return Order;
	}

	[Order(1)]
	[LookupName("_wu")]
	public void Position(int val)
	{
		Order = val;
	}

	[Order(2)]
	[LookupName("_fzdy")]
	public string Caption()
	{
		return m_fnjCaption;
	}

	[Order(2)]
	[LookupName("_fzdy")]
	public void Caption(string val)
	{
		m_fnjCaption = val;
	}

	[Order(3)]
	[LookupName("")]
	public int Width()
	{
		return m_fnjWidth;
	}

	[Order(3)]
	[LookupName("")]
	public void Width(int val)
	{
		m_fnjWidth = val;
	}

	[Order(4)]
	[LookupName("_mxhy")]
	public int Height()
	{
		return m_fnjHeight;
	}

	[Order(4)]
	[LookupName("_mxhy")]
	public void Height(int val)
	{
		m_fnjHeight = val;
	}

	[Order(5)]
	[LookupName("")]
	public DateTime Timestamp()
	{
		return m_fnjTimestamp;
	}

	[Order(5)]
	[LookupName("")]
	public void Timestamp(DateTime val)
	{
		m_fnjTimestamp = val;
	}

	[Order(6)]
	[LookupName("_bzsny")]
	public string Code()
	{
		return m_fnjCode;
	}

	[Order(6)]
	[LookupName("_bzsny")]
	public void Code(string val)
	{
		m_fnjCode = val;
	}

	[Order(7)]
	[LookupName("")]
	public bool IsVisible()
	{
		return m_fnjIsVisible;
	}

	[Order(7)]
	[LookupName("")]
	public void IsVisible(bool val)
	{
		m_fnjIsVisible = val;
	}

	[Order(8)]
	[LookupName("_nfnlyu")]
	public string Tag()
	{
		return m_fnjTag;
	}

	[Order(8)]
	[LookupName("_nfnlyu")]
	public void Tag(string val)
	{
		m_fnjTag = val;
	}
}
