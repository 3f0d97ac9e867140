using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class KeyComparer : IComparer<Dictionary<string, string>>
{
    private string m_sortProperty;

    [Obsolete("This constructor should never be used.")]
    private KeyComparer() {}

    public KeyComparer( string sortProperty )
    {
        m_sortProperty = sortProperty;
    }

    public int Compare( Dictionary<string, string> dict1, Dictionary<string, string> dict2 )
    {
        if (!dict1.ContainsKey(m_sortProperty) || !dict2.ContainsKey(m_sortProperty))
        {
            throw new ArgumentException("Couldn't locate property: " + m_sortProperty + " in one of the objects being compared.");
        }

        return System.String.Compare(dict1[m_sortProperty], dict2[m_sortProperty]);
    }
}
