/*
 * Checks ASP.NET output in two ways: a control rendered straight into a string through
 * HtmlTextWriter, and a page fetched with an Internet Explorer 6 user agent from a server started
 * by the hosting/serve script on port 8070.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web.UI;
using Xunit;

public class WebControlTests
{
	static string Render(Control control)
	{
		StringWriter html = new StringWriter();
		control.RenderControl(new HtmlTextWriter(html));
		return html.ToString();
	}

	[Fact]
	public void SimplestControlRendersItsTextInASpanWithItsColour()
	{
		SimplestWebControlVB.SimplestWebControlCtrlVB control = new SimplestWebControlVB.SimplestWebControlCtrlVB();
		control.Text = "Hello";
		control.ForeColor = Color.Green;
		Assert.Equal("<span style=\"color:Green;\">Hello</span>", Render(control));

		// A colour with no name goes out as its hex value, and no colour gives no colour style.
		control.ForeColor = Color.FromArgb(0x12, 0x34, 0x56);
		Assert.Equal("<span style=\"color:#123456;\">Hello</span>", Render(control));
		control.ForeColor = Color.Empty;
		Assert.Equal("<span>Hello</span>", Render(control));
	}

	[Fact]
	public void ScriptingExampleAsServedHoldsTheBrowserValuesAndEachScriptOnce()
	{
		Process server = Process.Start("bash", "\"" + Programs.Root + "/hosting/serve\" 8070");
		string page;
		try
		{
			WebClient browser = new WebClient();
			// Retries every half second for up to 120 attempts, about a minute, while the server
			// starts; on the last attempt the filter is false and the WebException fails the test.
			for (int attempt = 1 ; ; attempt++)
			{
				try
				{
					// A failed request clears the headers, so each attempt sets the browser again.
					browser.Headers[HttpRequestHeader.UserAgent] = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)";
					page = browser.DownloadString("http://127.0.0.1:8070/005/Default.aspx");
					break;
				}
				catch (WebException) when (attempt < 120)
				{
					Thread.Sleep(500);
				}
			}
		}
		finally
		{
			// Stops the server in finally, even when no page was fetched.
			Process.Start("kill", server.Id.ToString()).WaitForExit();
		}
		// These values come from the IE 6 user agent sent above.
		Assert.Contains("<span onClick=\"__doAlert();\">Browser name = IE6 JavaScript = True VBScript = True " +
			"EcmaScriptVersion = 1.2</span>", page);
		// Each script must appear exactly once; registering one twice would give two matches.
		Assert.Single(Regex.Matches(page, "alert\\(\"startup script\"\\)"));
		Assert.Single(Regex.Matches(page, "function __doAlert\\(\\)"));
		Assert.Single(Regex.Matches(page, "function __ChooseToSubmit\\(\\)"));
		Assert.Contains("return __ChooseToSubmit();", page);
	}
}
