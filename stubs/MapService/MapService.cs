/*
 * Stand-in for the map web service and the web beyond it (006_ConnectCF, 018_GetMap, 011_GPSBoyCF).
 * An HTTP proxy on this machine: the start commands point http_proxy at it, so the programs keep
 * their URLs. A mapgen request gets a GIF of iwd x iht pixels drawn from lat, lon, wid and ht: a
 * grid line every 0.01 degree, the centre marked and its coordinates written; any other GET
 * answers 200 with a short page, and a request that cannot be read 400.
 * Usage: mono MapService.exe [port]   (default 8123, on 127.0.0.1)
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

class MapService
{
	static void Main(string[] args)
	{
		var listener = new TcpListener(IPAddress.Loopback, args.Length > 0 ? int.Parse(args[0]) : 8123);
		listener.Start();
		while (true)
		{
			var client = listener.AcceptTcpClient();
			// A client that hangs up ends its own thread only.
			new Thread(() => { try { Serve(client); } catch (IOException) { } }) { IsBackground = true }.Start();
		}
	}

	static void Serve(TcpClient client)
	{
		using (client)
		using (var stream = client.GetStream())
		{
			var reader = new StreamReader(stream, Encoding.ASCII);
			string request = reader.ReadLine();
			while (!string.IsNullOrEmpty(reader.ReadLine())) { }
			if (request == null)
				return;
			byte[] body;
			string type, status = "200 OK";
			try
			{
				string url = request.Split(' ')[1];
				if (url.Contains("/cgi-bin/mapgen"))
				{
					body = Map(Query(url));
					type = "image/gif";
				}
				else
				{
					body = Encoding.ASCII.GetBytes("<html><body>ok</body></html>");
					type = "text/html";
				}
			}
			catch (Exception e)
			{
				// A request line or map query that cannot be read (a missing or non-numeric value).
				status = "400 Bad Request";
				body = Encoding.ASCII.GetBytes(e.Message);
				type = "text/plain";
			}
			var head = Encoding.ASCII.GetBytes("HTTP/1.0 " + status + "\r\nContent-Type: " + type + "\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
			stream.Write(head, 0, head.Length);
			stream.Write(body, 0, body.Length);
		}
	}

	static Dictionary<string, double> Query(string url)
	{
		var values = new Dictionary<string, double>();
		foreach (var pair in url.Substring(url.IndexOf('?') + 1).Split('&'))
		{
			var kv = pair.Split('=');
			double v;
			if (kv.Length == 2 && double.TryParse(Uri.UnescapeDataString(kv[1]), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
				values[kv[0]] = v;
		}
		return values;
	}

	public static byte[] Map(Dictionary<string, double> q)
	{
		double lat = q["lat"], lon = q["lon"], wid = q["wid"], ht = q["ht"];
		int w = (int)q["iwd"], h = (int)q["iht"];
		using (var bmp = new Bitmap(w, h))
		using (var g = Graphics.FromImage(bmp))
		using (var grid = new Pen(Color.LightGray))
		using (var font = new Font(FontFamily.GenericSansSerif, 9))
		{
			g.Clear(Color.FromArgb(240, 236, 220));
			double step = Math.Pow(10, Math.Floor(Math.Log10(wid / 2)));
			for (double x = Math.Ceiling((lon - wid / 2) / step) * step; x <= lon + wid / 2; x += step)
				g.DrawLine(grid, (float)((x - lon) / wid * w + w / 2.0), 0, (float)((x - lon) / wid * w + w / 2.0), h);
			for (double y = Math.Ceiling((lat - ht / 2) / step) * step; y <= lat + ht / 2; y += step)
				g.DrawLine(grid, 0, (float)(h / 2.0 - (y - lat) / ht * h), w, (float)(h / 2.0 - (y - lat) / ht * h));
			g.DrawLine(Pens.Blue, w / 2 - 6, h / 2, w / 2 + 6, h / 2);
			g.DrawLine(Pens.Blue, w / 2, h / 2 - 6, w / 2, h / 2 + 6);
			g.DrawString(string.Format(CultureInfo.InvariantCulture, "{0:0.0000}, {1:0.0000}  ({2} x {3} deg)", lat, lon, wid, ht), font, Brushes.Black, 4, 4);
			var gif = new MemoryStream();
			bmp.Save(gif, ImageFormat.Gif);
			return gif.ToArray();
		}
	}
}
