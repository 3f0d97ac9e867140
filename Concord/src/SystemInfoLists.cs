using System;
using System.Collections.Generic;

/// <summary>
/// The system-information lists of the window's third tab, one list of "name: value" lines each.
/// </summary>
internal sealed class SystemInfoLists
{
	// Operating system.
	public static List<string> bz()
	{
		return new List<string> { "OS: " + Environment.OSVersion.VersionString, "Platform: " + Environment.OSVersion.Platform, "64-bit OS: " + Environment.Is64BitOperatingSystem };
	}

	// Computer and user.
	public static List<string> ca()
	{
		return new List<string> { "Computer: " + Environment.MachineName, "User: " + Environment.UserName, "Domain: " + Environment.UserDomainName, "Interactive: " + Environment.UserInteractive };
	}

	// Processor.
	public static List<string> cb()
	{
		return new List<string> { "Processors: " + Environment.ProcessorCount, "64-bit process: " + Environment.Is64BitProcess, "Identifier: " + Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER") };
	}

	// Memory of this program.
	public static List<string> cc()
	{
		return new List<string> { "Working set: " + Environment.WorkingSet / 1024 + " KB", "Managed heap: " + GC.GetTotalMemory(false) / 1024 + " KB" };
	}

	// Drives.
	public static List<string> cd()
	{
		List<string> list = new List<string>();
		foreach (System.IO.DriveInfo drive in System.IO.DriveInfo.GetDrives())
		{
			list.Add(drive.Name + ": " + drive.DriveType + (drive.IsReady ? ", " + drive.AvailableFreeSpace / 1048576 + " MB free" : string.Empty));
		}
		return list;
	}

	// Network adapters.
	public static List<string> ce()
	{
		List<string> list = new List<string>();
		foreach (System.Net.NetworkInformation.NetworkInterface adapter in System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces())
		{
			list.Add(adapter.Name + ": " + adapter.OperationalStatus);
		}
		return list;
	}

	// .NET runtime.
	public static List<string> cf()
	{
		return new List<string> { "CLR: " + Environment.Version, "Runtime folder: " + System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory() };
	}

	// Environment variables.
	public static List<string> cg()
	{
		List<string> list = new List<string>();
		foreach (System.Collections.DictionaryEntry variable in Environment.GetEnvironmentVariables())
		{
			list.Add(variable.Key + ": " + variable.Value);
		}
		list.Sort(StringComparer.OrdinalIgnoreCase);
		return list;
	}

	// Culture and time.
	public static List<string> ch()
	{
		return new List<string> { "Culture: " + System.Globalization.CultureInfo.CurrentCulture.Name, "Time zone: " + TimeZoneInfo.Local.DisplayName, "Local time: " + DateTime.Now };
	}

	// Special folders.
	public static List<string> ci()
	{
		List<string> list = new List<string>();
		foreach (Environment.SpecialFolder folder in new[] { Environment.SpecialFolder.Desktop, Environment.SpecialFolder.MyDocuments, Environment.SpecialFolder.ApplicationData, Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.ProgramFiles })
		{
			list.Add(folder + ": " + Environment.GetFolderPath(folder));
		}
		return list;
	}

	// Running processes.
	public static List<string> cj()
	{
		List<string> list = new List<string>();
		foreach (System.Diagnostics.Process process in System.Diagnostics.Process.GetProcesses())
		{
			list.Add(process.ProcessName + ": " + process.Id);
		}
		list.Sort(StringComparer.OrdinalIgnoreCase);
		return list;
	}

	// System folders and uptime.
	public static List<string> ck()
	{
		return new List<string> { "System folder: " + Environment.SystemDirectory, "Current folder: " + Environment.CurrentDirectory, "Uptime: " + TimeSpan.FromMilliseconds(Environment.TickCount & int.MaxValue) };
	}
}
