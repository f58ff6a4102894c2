/*
 * Stand-in for the GPS receiver on the other end of the serial port (011_GPSBoyCF,
 * 017_PPCReadCommPort). It walks the track it is given (one "lat,lon" point a second, in degrees,
 * looping) and writes NMEA 0183 sentences computed from it ($GPRMC, $GPGGA, $GPGSV) to standard
 * output, paced at 4800 baud, once a second; whatever the program sends it is read and dropped.
 * socat joins its standard input and output to a pty that the port's setting names.
 * Usage: mono GpsReceiver.exe track.txt [seconds]
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

class GpsReceiver
{
	const int Baud = 4800;

	static void Main(string[] args)
	{
		var track = new List<double[]>();
		foreach (var line in File.ReadAllLines(args[0]))
		{
			var f = line.Split(',');
			if (f.Length == 2)
				track.Add(new[] { double.Parse(f[0], CultureInfo.InvariantCulture), double.Parse(f[1], CultureInfo.InvariantCulture) });
		}
		int seconds = args.Length > 1 ? int.Parse(args[1]) : int.MaxValue;
		new Thread(() => { var input = Console.OpenStandardInput(); var buf = new byte[256]; while (input.Read(buf, 0, buf.Length) > 0) { } }) { IsBackground = true }.Start();
		var output = Console.OpenStandardOutput();
		for (int t = 0; t < seconds; t++)
		{
			var start = DateTime.UtcNow;
			var bytes = Encoding.ASCII.GetBytes(Sentences(track, t, start));
			// A byte at a time, each when the line would have carried it (ten bits a byte).
			for (int i = 0; i < bytes.Length; i++)
			{
				output.WriteByte(bytes[i]);
				output.Flush();
				var due = TimeSpan.FromSeconds((i + 1) * 10.0 / Baud) - (DateTime.UtcNow - start);
				Thread.Sleep(due > TimeSpan.Zero ? due : TimeSpan.Zero);
			}
			var wait = TimeSpan.FromSeconds(1) - (DateTime.UtcNow - start);
			Thread.Sleep(wait > TimeSpan.Zero ? wait : TimeSpan.Zero);
		}
	}

	static string Sentences(List<double[]> track, int t, DateTime now)
	{
		var here = track[t % track.Count];
		var next = track[(t + 1) % track.Count];
		double dLat = next[0] - here[0];
		double dLon = (next[1] - here[1]) * Math.Cos(here[0] * Math.PI / 180);
		double knots = Math.Sqrt(dLat * dLat + dLon * dLon) * 60 * 3600;
		double course = (Math.Atan2(dLon, dLat) * 180 / Math.PI + 360) % 360;
		string time = now.ToString("HHmmss.00", CultureInfo.InvariantCulture);
		string lat = Degrees(here[0], 2) + (here[0] < 0 ? ",S," : ",N,");
		string lon = Degrees(here[1], 3) + (here[1] < 0 ? ",W" : ",E");
		var text = new StringBuilder();
		text.Append(Sentence(string.Format(CultureInfo.InvariantCulture, "GPRMC,{0},A,{1}{2},{3:0.0},{4:0.0},{5:ddMMyy},,", time, lat, lon, knots, course, now)));
		text.Append(Sentence(string.Format(CultureInfo.InvariantCulture, "GPGGA,{0},{1}{2},1,08,1.0,{3:0.0},M,-31.0,M,,", time, lat, lon, 30 + 5 * Math.Sin(t / 20.0))));
		// Twelve satellites on slow arcs across the sky, four to a GSV message.
		for (int m = 0; m < 3; m++)
		{
			var gsv = new StringBuilder("GPGSV,3," + (m + 1) + ",12");
			for (int i = m * 4; i < m * 4 + 4; i++)
			{
				int elevation = (int)(45 + 40 * Math.Sin((t / 60.0) + i));
				int azimuth = (int)((i * 30 + t / 4.0) % 360);
				gsv.AppendFormat(CultureInfo.InvariantCulture, ",{0:00},{1:00},{2:000},{3:00}", i * 2 + 1, elevation, azimuth, 30 + elevation / 5);
			}
			text.Append(Sentence(gsv.ToString()));
		}
		return text.ToString();
	}

	// ddmm.mmmm or dddmm.mmmm, the hemisphere given apart.
	static string Degrees(double value, int width)
	{
		value = Math.Abs(value);
		int whole = (int)value;
		return whole.ToString(new string('0', width)) + ((value - whole) * 60).ToString("00.0000", CultureInfo.InvariantCulture);
	}

	static string Sentence(string body)
	{
		int sum = 0;
		foreach (char c in body)
			sum ^= c;
		return "$" + body + "*" + sum.ToString("X2") + "\r\n";
	}
}
