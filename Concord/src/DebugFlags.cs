/*
 * Static switch read by LicenceManager.Init; when set, the server client is disconnected and an
 * error is logged.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

[ComVisible(false), EditorBrowsable(EditorBrowsableState.Never)]
sealed class DebugFlags
{
    public static bool IsDebugMode;
}
