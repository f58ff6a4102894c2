/*
 * Stand-in for xsp4, the web server that hosts 014_UseToolBar: Debian's xsp4 does not start on this
 * Mono (it fails loading Mono.Security's TLS types). It serves the ASP.NET site in the folder it is
 * given through System.Web's own runtime, on http://127.0.0.1:PORT/ only.
 * Usage: mono WebHost.exe SITE_FOLDER [port]   (default 8080)
 */
using System;
using System.IO;
using System.Net;
using System.Web;
using System.Web.Hosting;

class WebHost : MarshalByRefObject
{
	static void Main(string[] args)
	{
		string site = Path.GetFullPath(args[0]);
		// The site runs in a domain of its own, which loads this class from the site's bin folder.
		File.Copy(typeof(WebHost).Assembly.Location, Path.Combine(site, "bin", "WebHost.exe"), true);
		var host = (WebHost)ApplicationHost.CreateApplicationHost(typeof(WebHost), "/", site);
		host.Serve(args.Length > 1 ? int.Parse(args[1]) : 8080);
	}

	public void Serve(int port)
	{
		var listener = new HttpListener();
		listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
		listener.Start();
		Console.WriteLine("Serving {0} on http://127.0.0.1:{1}/", HttpRuntime.AppDomainAppPath, port);
		while (true)
			HttpRuntime.ProcessRequest(new Request(listener.GetContext(), port));
	}

	public override object InitializeLifetimeService()
	{
		return null;
	}
}

/// <summary>
/// One request of the listener handed to the ASP.NET runtime: verb, headers and posted body in,
/// status, headers and body out.
/// </summary>
class Request : SimpleWorkerRequest
{
	readonly HttpListenerContext context;
	readonly int port;
	readonly byte[] body;

	public Request(HttpListenerContext context, int port)
		: base(context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), TextWriter.Null)
	{
		this.context = context;
		this.port = port;
		var posted = new MemoryStream();
		context.Request.InputStream.CopyTo(posted);
		body = posted.ToArray();
	}

	public override string GetHttpVerbName() { return context.Request.HttpMethod; }
	public override int GetLocalPort() { return port; }
	public override string GetKnownRequestHeader(int index) { return context.Request.Headers[GetKnownRequestHeaderName(index)]; }
	public override string GetUnknownRequestHeader(string name) { return context.Request.Headers[name]; }
	public override byte[] GetPreloadedEntityBody() { return body; }
	public override bool IsEntireEntityBodyIsPreloaded() { return true; }

	public override void SendStatus(int statusCode, string statusDescription)
	{
		context.Response.StatusCode = statusCode;
		context.Response.StatusDescription = statusDescription;
	}

	public override void SendKnownResponseHeader(int index, string value)
	{
		SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
	}

	public override void SendUnknownResponseHeader(string name, string value)
	{
		if (name == "Content-Length")
			context.Response.ContentLength64 = long.Parse(value);
		else if (name == "Content-Type")
			context.Response.ContentType = value;
		else if (name == "Location")
			context.Response.RedirectLocation = value;
		else if (name != "Transfer-Encoding" && name != "Connection" && name != "Keep-Alive")
			context.Response.AddHeader(name, value);
	}

	public override void SendResponseFromMemory(byte[] data, int length)
	{
		context.Response.OutputStream.Write(data, 0, length);
	}

	public override void EndOfRequest()
	{
		context.Response.Close();
	}
}
