/*
 * Implements ILogWriter with methods that do nothing, so a log writer can be supplied that records
 * nothing.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

internal sealed partial class NullLogger : ILogWriter
{
	public NullLogger()
	{
	}

	public void Write(string message)
	{
	}

	public void Write(string format, params object[] args)
	{
	}

	public void WriteError(string format, params object[] args)
	{
	}
}
