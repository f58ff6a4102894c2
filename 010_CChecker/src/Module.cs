/*
 * The C-style printf that CCC calls: writes the format to standard output with each %d replaced
 * by the next argument, in order. A null format throws.
 */
using System;
using System.Text;

namespace CChecker
{
	public class Module
	{
		public static void printf (string format, params object[] args)
		{
			if (format == null)
				throw new ArgumentNullException ("format");
			StringBuilder text = new StringBuilder ();
			int next = 0;
			for (int i = 0; i < format.Length; i++) {
				if (format [i] == '%' && i + 1 < format.Length && format [i + 1] == 'd') {
					text.Append (args [next++]);
					i++;
				} else
					text.Append (format [i]);
			}
			Console.Out.Write (text.ToString ());
		}
	}
}
