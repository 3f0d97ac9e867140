using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class SortOrderComparer : IComparer<RecordBase>
{
    public int Compare(RecordBase x, RecordBase y)
    {
        return x.SortOrder().CompareTo(y.SortOrder());
    }
}
