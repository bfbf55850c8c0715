using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

// A browser for the tests: keeps its cookies, does not follow redirects, and posts a page's form
// back with its hidden fields.
public class WebSession
{
	readonly CookieContainer cookies = new CookieContainer();
	public string Location;
	public string Body;

	public string Get(string url)
	{
		return Send((HttpWebRequest)WebRequest.Create(url), null);
	}

	/// <summary>
	/// Posts the hidden fields of the last page with the given fields to its own address.
	/// </summary>
	public string Post(string url, IDictionary<string, string> fields)
	{
		StringBuilder form = new StringBuilder();
		foreach (Match hidden in Regex.Matches(Body, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
			Add(form, hidden.Groups[1].Value, HttpUtility.HtmlDecode(hidden.Groups[2].Value));
		foreach (KeyValuePair<string, string> field in fields)
			Add(form, field.Key, field.Value);
		HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
		request.Method = "POST";
		request.ContentType = "application/x-www-form-urlencoded";
		return Send(request, Encoding.ASCII.GetBytes(form.ToString()));
	}

	static void Add(StringBuilder form, string name, string value)
	{
		form.Append(form.Length == 0 ? "" : "&").Append(HttpUtility.UrlEncode(name)).Append('=').Append(HttpUtility.UrlEncode(value));
	}

	string Send(HttpWebRequest request, byte[] content)
	{
		request.CookieContainer = cookies;
		request.AllowAutoRedirect = false;
		if (content != null)
			using (Stream stream = request.GetRequestStream())
				stream.Write(content, 0, content.Length);
		HttpWebResponse response;
		try
		{
			response = (HttpWebResponse)request.GetResponse();
		}
		catch (WebException e)
		{
			response = (HttpWebResponse)e.Response;
		}
		using (response)
		using (StreamReader reader = new StreamReader(response.GetResponseStream()))
		{
			Location = response.Headers["Location"];
			Body = reader.ReadToEnd();
		}
		return Body;
	}
}
