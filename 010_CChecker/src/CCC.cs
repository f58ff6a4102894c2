/*
 * Main calls Test with 3 and 5, passes its result to Module.printf, runs TestException with 8,
 * then blocks on Console.ReadLine so the console stays open.
 */
using System;

namespace CChecker
{
	public class CCC
	{
		public static int nVal;
		public static int Test (int first, int second)
		{
			Module.printf ("param1 value %d:\r\n", first);
			Module.printf ("param2 value %d:\r\n", second);
			// Test always returns 0, whatever its arguments.
			int result = 0;
			Module.printf ("return value %d:\r\n", result);
			return result;
		}
		public static void TestException (int value)
		{
			// The catch takes any Exception type, so TestException never lets the call's failure
			// reach Main.
			try {
				Module.printf (null, value);
			} catch (Exception) {
				Console.WriteLine ("Exception!");
			}
		}
		public static int Main (string[] args)
		{
			int returnval = Test (3, 5);
			Module.printf ("int32 CChecker.CCC::Test( int32, int32 ) has returned %d\r\n", returnval);
			TestException (8);
			Console.WriteLine ("Press Enter to exit...");
			Console.ReadLine ();
			return 0;
		}
	}
}
