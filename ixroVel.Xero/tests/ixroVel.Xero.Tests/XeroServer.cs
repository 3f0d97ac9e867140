using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace ixroVel.Tests
{
	/// <summary>
	/// Starts stubs/xero-server on a free loopback port with the given ledger, points the plug-in's library at it
	/// (XEROAPI_BASE_URL).
	/// </summary>
	sealed class XeroServer : IDisposable
	{
		public XeroServer(string ledgerJson)
		{
			var root = Path.GetDirectoryName(typeof(XeroServer).Assembly.Location);
			while (!File.Exists(Path.Combine(root, "build.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));
			_ledger = Path.GetTempFileName();
			File.WriteAllText(_ledger, ledgerJson);
			var psi = new ProcessStartInfo("python3", "-u \"" + Path.Combine(root, "stubs/xero-server/xero_server.py") + "\" \"" + _ledger + "\"")
			{
				UseShellExecute = false,
				RedirectStandardOutput = true,
				RedirectStandardError = true,
			};
			_process = Process.Start(psi);
			_process.ErrorDataReceived += (s, e) => { };
			_process.BeginErrorReadLine();
			BaseUrl = _process.StandardOutput.ReadLine().Split(' ').Last();
			Environment.SetEnvironmentVariable("XEROAPI_BASE_URL", BaseUrl);
		}

		public string BaseUrl { get; private set; }

		/// <summary>
		/// Plays the user: reads the authorise page (opened by hand, as Mono 6.8 starts no browser for a URL)
		/// and returns the verification code it shows.
		/// </summary>
		public string VerifierOnAuthorisePage()
		{
			var page = new WebClient().DownloadString(BaseUrl + "oauth/Authorize");
			return Regex.Match(page, "id=\"verifier\">([^<]+)<").Groups[1].Value;
		}

		public void Dispose()
		{
			try { _process.Kill(); } catch (InvalidOperationException) { }
			_process.Dispose();
			File.Delete(_ledger);
		}

		private readonly Process _process;
		private readonly string _ledger;
	}
}
