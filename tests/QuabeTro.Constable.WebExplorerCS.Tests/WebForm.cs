/*
 * Lets the web tests run the explorer and act as its browser: WebHost starts the explorer as a
 * separate process on a free loopback port and stops it at the end, and WebForm sends requests to
 * it. WebForm keeps the last response in Html and ContentType, and its readers pull values out of
 * that text with regular expressions. Post builds its body from the fields of that page, so a page
 * must have been fetched first. Cookies are kept across requests, so a session cookie set by the
 * server is sent back.
 */
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;

namespace QuabeTro.Constable.WebExplorerCS.Tests
{
	/// <summary>
	/// The explorer hosted by run-web.sh on free ports of 127.0.0.1, for the whole test class.
	/// </summary>
	public class WebHost : IDisposable
	{
		public readonly string BaseUrl;
		private Process _process;

		public WebHost()
		{
			// Goes up five levels from the test output directory to the repository root, where
			// run-web.sh is expected.
			string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
			// Binding to port 0 lets the system pick a free port; the listener is stopped at once
			// so the web process can bind it.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			ProcessStartInfo info = new ProcessStartInfo(Path.Combine(root, "run-web.sh"), Path.Combine(root, "src/QuabeTro.Constable.WebExplorerCS") + " " + port);
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			info.RedirectStandardError = true;
			_process = Process.Start(info);
			BaseUrl = "http://127.0.0.1:" + port + "/";
			// Waits up to about a minute, 300 tries 200 ms apart, for the port to accept a
			// connection, taken as the sign that the server is listening.
			for (int i = 0; i < 300; i++)
			{
				try
				{
					new TcpClient("127.0.0.1", port).Close();
					return;
				}
				catch (SocketException)
				{
					Thread.Sleep(200);
				}
			}
		}

		public void Dispose()
		{
			// Sends SIGTERM through kill, then waits up to ten seconds for the process to exit.
			Process.Start("kill", "-TERM " + _process.Id).WaitForExit();
			_process.WaitForExit(10000);
		}
	}

	/// <summary>
	/// A browser's part: keeps the session cookie, and posts the form back with every field as the
	/// page rendered it (view state included), plus the changes and the button of the test.
	/// </summary>
	public class WebForm
	{
		private string _baseUrl;
		private CookieContainer _cookies = new CookieContainer();
		public string Html;
		public string ContentType;

		public WebForm(string baseUrl)
		{
			_baseUrl = baseUrl;
		}

		public string Get(string page)
		{
			return Send(page, null);
		}

		/// <summary>
		/// Submits the current page: button is a submit name, or "target:NAME" for a link button.
		/// </summary>
		public string Post(string button, params string[] changes)
		{
			// Starts from every field as rendered, so hidden state travels back unchanged; changes
			// come as name, value pairs, and an odd last entry is ignored.
			NameValueCollection fields = Fields();
			for (int i = 0; i + 1 < changes.Length; i += 2)
				fields[changes[i]] = changes[i + 1];
			// A link button's name goes in __EVENTTARGET (Substring(7) drops the seven characters
			// of target:); otherwise the button's own name is posted with any value, as a browser
			// sends the clicked submit button.
			if (button.StartsWith("target:"))
				fields["__EVENTTARGET"] = button.Substring(7);
			else
				fields[button] = "x";
			StringBuilder body = new StringBuilder();
			// A key with several values, such as a multi-select list, is sent once for each value.
			foreach (string key in fields.AllKeys)
			{
				foreach (string value in fields.GetValues(key))
					body.Append(HttpUtility.UrlEncode(key)).Append('=').Append(HttpUtility.UrlEncode(value)).Append('&');
			}
			// Posts to the form's action attribute, HTML-decoded and taken relative to the base
			// URL.
			Match action = Regex.Match(Html, "<form[^>]*action=\"([^\"]*)\"");
			return Send(HttpUtility.HtmlDecode(action.Groups[1].Value), body.ToString());
		}

		private string Send(string page, string body)
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(_baseUrl + page);
			request.CookieContainer = _cookies;
			// A null body means GET; otherwise the body is sent form-urlencoded in UTF-8.
			if (body != null)
			{
				request.Method = "POST";
				request.ContentType = "application/x-www-form-urlencoded";
				byte[] data = Encoding.UTF8.GetBytes(body);
				using (Stream stream = request.GetRequestStream())
					stream.Write(data, 0, data.Length);
			}
			using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
			using (StreamReader reader = new StreamReader(response.GetResponseStream()))
			{
				// Both are replaced on every response, so later reads see only the latest page.
				ContentType = response.ContentType;
				Html = reader.ReadToEnd();
			}
			return Html;
		}

		public NameValueCollection Fields()
		{
			NameValueCollection fields = new NameValueCollection();
			foreach (Match input in Regex.Matches(Html, "<input" + Attributes + ">"))
			{
				string type = Attribute(input.Value, "type");
				string name = Attribute(input.Value, "name");
				// Skips unnamed inputs, submit and image buttons, which are sent only when
				// clicked, and unchecked checkboxes; a checked checkbox sends on.
				if (name == null || type == "submit" || type == "image" || (type == "checkbox" && input.Value.IndexOf("checked") < 0))
					continue;
				fields.Add(name, type == "checkbox" ? "on" : (Attribute(input.Value, "value") ?? ""));
			}
			foreach (Match select in Regex.Matches(Html, "<select" + Attributes + ">(.*?)</select>", RegexOptions.Singleline))
			{
				string name = Attribute(select.Groups[1].Value, "name");
				MatchCollection options = Regex.Matches(select.Groups[2].Value, "<option" + Attributes + ">");
				bool any = false;
				foreach (Match option in options)
				{
					if (option.Groups[1].Value.IndexOf("selected") >= 0)
					{
						fields.Add(name, Attribute(option.Groups[1].Value, "value"));
						any = true;
					}
				}
				// A list with no selected option still sends its first option when it has no size
				// attribute, as a drop-down always shows a choice, while a sized list box sends
				// nothing.
				if (!any && options.Count > 0 && Attribute(select.Groups[1].Value, "size") == null)
					fields.Add(name, Attribute(options[0].Groups[1].Value, "value"));
			}
			foreach (Match area in Regex.Matches(Html, "<textarea([^>]*)>(.*?)</textarea>", RegexOptions.Singleline))
				fields.Add(Attribute(area.Groups[1].Value, "name"), HttpUtility.HtmlDecode(area.Groups[2].Value.TrimStart('\r', '\n')));
			return fields;
		}

		/// <summary>
		/// The option texts of a list, in order.
		/// </summary>
		public string[] Options(string id)
		{
			Match select = Regex.Match(Html, "<select[^>]*id=\"" + id + "\"" + Attributes + ">(.*?)</select>", RegexOptions.Singleline);
			MatchCollection options = Regex.Matches(select.Groups[2].Value, "<option" + Attributes + ">([^<]*)</option>");
			string[] texts = new string[options.Count];
			for (int i = 0; i < texts.Length; i++)
				texts[i] = HttpUtility.HtmlDecode(options[i].Groups[2].Value);
			return texts;
		}

		public string Text(string id)
		{
			// When no span has that id the group is unmatched and the result is an empty string.
			return HttpUtility.HtmlDecode(Regex.Match(Html, "<span id=\"" + id + "\"[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups[1].Value);
		}

		/// <summary>
		/// The name of the Execute button in the grid row of an action.
		/// </summary>
		public string ExecuteButton(string actionId)
		{
			// Finds the table row whose first cell is the action id and takes the name of the
			// first input in it; with no such row the result is null.
			Match row = Regex.Match(Html, "<tr[^>]*>\\s*<td>" + actionId + "</td>.*?</tr>", RegexOptions.Singleline);
			return Attribute(Regex.Match(row.Value, "<input" + Attributes + ">").Value, "name");
		}

		/// <summary>
		/// A tag with its attributes, whose quoted values may hold "&gt;".
		/// </summary>
		private const string Attributes = "((?:[^>\"]|\"[^\"]*\")*)";

		private static string Attribute(string tag, string name)
		{
			// The leading whitespace keeps a name from matching the tail of a longer attribute, so
			// name does not match xname=; only double-quoted values are read, they come back
			// HTML-decoded, and null means the attribute is absent.
			Match match = Regex.Match(tag, "\\s" + name + "=\"([^\"]*)\"");
			return match.Success ? HttpUtility.HtmlDecode(match.Groups[1].Value) : null;
		}
	}
}
