/*
 * Starts the example site once for the test class through xUnit's class fixture, then requests it
 * over HTTP as two kinds of browser. ExampleSite walks up from the test output folder to the one
 * holding run.sh. It copies the example into a fresh temp folder with the built library in its
 * bin, picks a loopback port, launches the serve script and polls until the root page answers.
 * Both tests share that running site, and Dispose stops the script and deletes the copy. One test
 * checks the markup a script-capable user agent gets; the other follows the Next link by posting
 * the form back four times.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

/// <summary>
/// Serves a copy of the example folder, with the library built beside these tests in its bin,
/// through "run.sh serve" (nginx + fastcgi-mono-server4) on a free 127.0.0.1 port.
/// </summary>
public class ExampleSite : IDisposable
{
	public readonly string BaseUrl;
	/// <summary>
	/// The GUID in the name gives each fixture instance its own folder under the temp path.
	/// </summary>
	readonly string dir = Path.Combine(Path.GetTempPath(), "nitroscroll-" + Guid.NewGuid().ToString("N"));
	readonly Process host;

	public ExampleSite()
	{
		string root = AppDomain.CurrentDomain.BaseDirectory;
		// Climbs one directory at a time; if no ancestor holds run.sh, GetDirectoryName eventually
		// returns null and Path.Combine throws.
		while (!File.Exists(Path.Combine(root, "run.sh")))
			root = Path.GetDirectoryName(root.TrimEnd('/'));
		string example = Path.Combine(root, "002_MelbeTiaServerControls/example");
		foreach (string file in Directory.GetFiles(example, "*", SearchOption.AllDirectories))
		{
			// Cutting the example path plus its separator leaves the path relative to the example,
			// which is rebuilt under the temp folder.
			string target = Path.Combine(dir, file.Substring(example.Length + 1));
			Directory.CreateDirectory(Path.GetDirectoryName(target));
			File.Copy(file, target, true);
		}
		Directory.CreateDirectory(Path.Combine(dir, "bin"));
		File.Copy(typeof(MelbeTia.ServerControls.NitroScroll).Assembly.Location, Path.Combine(dir, "bin/MelbeTia.ServerControls.dll"), true);
		// Binding to port 0 makes the OS choose a free port; the listener is stopped at once so
		// the server can bind that port.
		TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
		listener.Start();
		int port = ((IPEndPoint)listener.LocalEndpoint).Port;
		listener.Stop();
		BaseUrl = "http://127.0.0.1:" + port + "/";
		host = Process.Start(new ProcessStartInfo("bash", string.Format("\"{0}/run.sh\" serve \"{1}\" {2}", root, dir, port)) { UseShellExecute = false });
		// Retries every 500 ms; the exception filter swallows WebException only within 90 seconds,
		// after which it propagates and construction fails.
		for (DateTime started = DateTime.Now; ; Thread.Sleep(500))
		{
			try { new WebClient().DownloadString(BaseUrl); break; }
			catch (WebException) when (DateTime.Now - started < TimeSpan.FromSeconds(90)) { }
		}
	}

	public void Dispose()
	{
		// SIGTERM goes to the bash process through the kill command, and the wait of up to ten
		// seconds lets it exit before the copied folder is deleted.
		Process.Start("kill", "-TERM " + host.Id).WaitForExit();
		host.WaitForExit(10000);
		Directory.Delete(dir, true);
	}
}

public class ExamplePageTests : IClassFixture<ExampleSite>
{
	readonly ExampleSite site;

	public ExamplePageTests(ExampleSite site)
	{
		this.site = site;
	}

	/// <summary>
	/// Each test chooses the user agent it sends, which is the only difference between the script
	/// and scriptless requests below.
	/// </summary>
	HttpClient Client(string userAgent)
	{
		HttpClient client = new HttpClient();
		client.DefaultRequestHeaders.UserAgent.ParseAdd(userAgent);
		return client;
	}

	[Fact]
	public void ScriptBrowserGetsEveryVisibleItemAndTheParameters()
	{
		string html = Client("Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)").GetStringAsync(site.BaseUrl).Result;
		// Each hidden span is one panel; three are expected, and the hidden item's text must not
		// appear.
		List<string> panels = Regex.Matches(html, "<span id=\"(\\w+)\" style=\"VISIBILITY:hidden;\">").Cast<Match>().Select(m => m.Groups[1].Value).ToList();
		Assert.Equal(3, panels.Count);
		Assert.DoesNotContain("Hidden item", html);
		string container = Regex.Match(html, "<span id=\"(\\w+)\" style=\"POSITION:absolute;\">").Groups[1].Value;
		// The Params field carries the container id, item count, fade colours and timings, then
		// one Panel entry per panel id in page order.
		Assert.Contains("name=\"Params_NitroScroll1\" id=\"Params_NitroScroll1\" value=\"Container:" + container + ";NumItems:3;StartR:255;StartG:255;StartB:255;EndR:0;EndG:0;EndB:128;"
			+ "FadeLinks:True;ScrollDelay:2000;EffectDelay:400;Fade:True;Scroll:True;NumFrames:20;Height:80;"
			+ string.Concat(panels.Select(p => "Panel:" + p + ";")) + "\"", html);
		Assert.Single(Regex.Matches(html, "function NitroScroll_Start\\(id\\)").Cast<Match>());
		Assert.Single(Regex.Matches(html, "function GetFormVariable").Cast<Match>());
		Assert.Contains("var ScrollList =  new Array('NitroScroll1');", html);
	}

	[Fact]
	public void ScriptlessBrowserGetsTheNextVisibleItemFromTheLink()
	{
		HttpClient client = Client("Lynx/2.8.9");
		string html = client.GetStringAsync(site.BaseUrl).Result;
		List<string> shown = new List<string>();
		// Each round records the shown item, then posts back; the expected sequence skips the
		// hidden item and wraps from Fourth back to First.
		for (int i = 0; i < 4; i++)
		{
			shown.Add(Regex.Match(html, "(First|Second|Fourth) item").Value);
			// Every hidden input, view state included, is sent back HTML-decoded so the server
			// sees the page's own form values.
			Dictionary<string, string> form = Regex.Matches(html, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]+\" value=\"([^\"]*)\"").Cast<Match>()
				.ToDictionary(m => m.Groups[1].Value, m => WebUtility.HtmlDecode(m.Groups[2].Value));
			// The postback target is the control id in the Next link's __doPostBack call, whose
			// quotes are encoded as &#39;.
			form["__EVENTTARGET"] = Regex.Match(html, "__doPostBack\\(&#39;([^&]+)&#39;,&#39;&#39;\\)\">Next-></a>").Groups[1].Value;
			html = client.PostAsync(site.BaseUrl + "default.aspx", new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
		}
		Assert.Equal(new[] { "First item", "Second item", "Fourth item", "First item" }, shown);
	}
}
