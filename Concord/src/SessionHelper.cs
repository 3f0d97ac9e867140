/*
 * Reports whether the current session is remote by calling GetSystemMetrics with index 0x1000 and
 * treating any nonzero result as true.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class SessionHelper
{
    [DllImport("user32.dll", EntryPoint = "GetSystemMetrics")]
    static extern Int32 GetSystemMetrics(Int32 index);

    public SessionHelper()
    {
    }

    internal static bool IsRemoteSession()
    {
        return GetSystemMetrics(0x1000) != 0;
     }
}
