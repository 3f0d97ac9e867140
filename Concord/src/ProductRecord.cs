using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

[ComVisible(false)]
[EditorBrowsable(EditorBrowsableState.Never)]
[LookupName("")]
internal sealed class ProductRecord : RecordBase
{
	#region Private Fields
	private string m_fnjTitle;

	private string m_fnjDescription;

	private bool m_fnjIsEnabled;

	private bool m_fnjIsLocked;

	private int m_fnjQuantity;

	private int m_fnjLevel;

	private bool m_fnjIsHidden;

	private int m_fnjRank;

	private DateTime m_fnjReleaseDate;

	private int m_fnjRevision;

	private bool m_fnjIsPremium;

	private string m_fnjNotes;

	private ItemRecord[] m_fnjItems;
	#endregion

	public ProductRecord() { }

	public ProductRecord( ILogWriter app ) : base( app )
	{
		m_fnjItems = new ItemRecord[0];
	}

	#region Public Properties

	[Order( 1 )]
	[LookupName( "_swiyfiy_ayx" )]
	public string Title()
	{
		return m_fnjTitle;
	}

	[Order( 1 )]
	[LookupName( "_swiyfiy_ayx" )]
	public void Title( string val )
	{
		m_fnjTitle = val;
	}

	[Order( 2 )]
	[LookupName( "" )]
	public string Description()
	{
		return m_fnjDescription;
	}

	[Order( 2 )]
	[LookupName( "" )]
	public void Description( string val )
	{
		m_fnjDescription = val;
	}

	[Order( 3 )]
	[LookupName( "" )]
	public ItemRecord[] Items()
	{
		return m_fnjItems;
	}

	[Order( 3 )]
	[LookupName( "" )]
	public void Items( ItemRecord[] val )
	{
		m_fnjItems = val;
	}

	[Order( 4 )]
	[LookupName( "_wl_hykwguwi_uzxl" )]
	public bool IsEnabled()
	{
		return m_fnjIsEnabled;
	}

	[Order( 4 )]
	[LookupName( "_wl_hykwguwi_uzxl" )]
	public void IsEnabled( bool val )
	{
		m_fnjIsEnabled = val;
	}

	[Order( 5 )]
	[LookupName( "_hykwguwi_uzxl" )]
	public int Quantity()
	{
		return m_fnjQuantity;
	}

	[Order( 5 )]
	[LookupName( "_hykwguwi_uzxl" )]
	public void Quantity( int val )
	{
		m_fnjQuantity = val;
	}

	[Order( 6 )]
	[LookupName( "" )]
	public bool IsLocked()
	{
		return m_fnjIsLocked;
	}

	[Order( 6 )]
	[LookupName( "" )]
	public void IsLocked( bool val )
	{
		m_fnjIsLocked = val;
	}

	[Order( 7 )]
	[LookupName( "" )]
	public int Level()
	{
		return m_fnjLevel;
	}

	[Order( 7 )]
	[LookupName( "" )]
	public void Level( int val )
	{
		m_fnjLevel = val;
	}

	[Order( 8 )]
	[LookupName( "" )]
	public bool IsHidden()
	{
		return m_fnjIsHidden;
	}

	[Order( 8 )]
	[LookupName( "" )]
	public void IsHidden( bool val )
	{
		m_fnjIsHidden = val;
	}

	[Order( 9 )]
	[LookupName( "" )]
	public int Rank()
	{
		return m_fnjRank;
	}

	[Order( 9 )]
	[LookupName( "" )]
	public void Rank( int val )
	{
		m_fnjRank = val;
	}

	[Order( 10 )]
	[LookupName( "_kymkwybyu_zm" )]
	public DateTime ReleaseDate()
	{
		return m_fnjReleaseDate;
	}

	[Order( 10 )]
	[LookupName( "_kymkwybyu_zm" )]
	public void ReleaseDate( DateTime val )
	{
		m_fnjReleaseDate = val;
	}

	[Order( 11 )]
	[LookupName( "" )]
	public int Revision()
	{
		return m_fnjRevision;
	}

	[Order( 11 )]
	[LookupName( "" )]
	public void Revision( int val )
	{
		m_fnjRevision = val;
	}

	[Order( 12 )]
	[LookupName( "" )]
	public bool IsPremium()
	{
		return m_fnjIsPremium;
	}

	[Order( 12 )]
	[LookupName( "" )]
	public void IsPremium( bool val )
	{
		m_fnjIsPremium = val;
	}

	[Order( 13 )]
	[LookupName( "_nfnlyu" )]
	public string Notes()
	{
		return m_fnjNotes;
	}

	[Order( 13 )]
	[LookupName( "_nfnlyu" )]
	public void Notes( string val )
	{
		m_fnjNotes = val;
	}

	/// <summary>
	/// Retrieves the digital signature to associate with this object.
	/// </summary>
	/// <returns>The value assigned.</returns>
	[Order( 14 )]
	[LookupName( "" )]
	public new string Signature()
	{
		return Payload;
	}

	/// <summary>
	/// Sets the digital signature to associate with this object.
	/// </summary>
	/// <param name="val">The value to assign.</param>
	[Order( 14 )]
	[LookupName( "" )]
	public new void Signature( string val )
	{
		Payload = val;
	}
	#endregion
}
