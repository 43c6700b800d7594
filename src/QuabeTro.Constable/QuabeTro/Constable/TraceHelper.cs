/*
 * Writes trace lines in the "Constable" category, gated by a lazily created TraceSwitch named
 * "QuabeTro.Constable". Each public method drops messages whose level is above the switch level.
 * WriteLineImpl then prefixes the thread's hash code in hex, the time and the calling method's
 * type and name, and calls Trace.WriteLine.
 */
using System;
using System.Threading;
using System.Diagnostics;
using System.Reflection;

namespace QuabeTro.Constable
{
	internal sealed class TraceHelper
	{
		private const string TraceCategory = "Constable";
		private const string TraceSwitchName = "QuabeTro.Constable";

		private sealed class ConstableTraceSwitch : TraceSwitch
		{
			private static ConstableTraceSwitch _instance;

			private ConstableTraceSwitch() : base( TraceSwitchName, TraceSwitchName ) {}

			public static ConstableTraceSwitch Switch 
			{
				get
				{
					if (_instance == null)
					{
						lock(typeof(ConstableTraceSwitch))
						{
							if (_instance == null)
							{
								_instance = new ConstableTraceSwitch();
							}
						}
					}
					return _instance;
				}
			}
		}

		// Public / Internal Statics

		public static void TraceError( string format, params object[] args )
		{
			// Skipping 3 frames passes over WriteLineImpl, WriteLineIfLevel and this method, so
			// frame 0 of the trace is the code that called TraceError.
			WriteLineIfLevel( 3, TraceLevel.Error, format, args );
		}

		public static void TraceWarning( string format, params object[] args )
		{
			WriteLineIfLevel( 3, TraceLevel.Warning, format, args );
		}

		public static void TraceInfo( string format, params object[] args )
		{
			WriteLineIfLevel( 3, TraceLevel.Info, format, args );
		}

		public static void TraceVerbose( string format, params object[] args )
		{
			WriteLineIfLevel( 3, TraceLevel.Verbose, format, args );
		}

		public static void TraceForLevel( TraceLevel level, string format, params object[] args )
		{
			// TraceLevel runs from Off through Error, Warning and Info to Verbose, so with the
			// switch at Warning an Info message is dropped and an Error message is written.
			if (level > Switch.Level)
			{
				return;
			}
			// Only WriteLineImpl and this method sit above the caller here, hence 2 frames.
			WriteLineImpl( 2, format, args );
		}

		internal static TraceSwitch Switch { get { return ConstableTraceSwitch.Switch; } }

		// Impl

		private static void WriteLineIfLevel( int framesToIgnore, TraceLevel level, string format, params object[] args )
		{
			if (level > Switch.Level)
			{
				return;
			}
			WriteLineImpl( framesToIgnore, format, args );
		}

		private static void WriteLineImpl( int framesToIgnore, string format, params object[] args )
		{
			try
			{
				string strCaller = "(unknown)";

				StackTrace st = new StackTrace( framesToIgnore, false );

				if (st.FrameCount > 0)
				{
					StackFrame sf = st.GetFrame(0);
					MethodBase mb = sf.GetMethod();
					if (mb != null)
					{
						strCaller = mb.DeclaringType.Name + "." + mb.Name;
					}
				}

				string strMsg = String.Format(format, args);

				string strTime = String.Format("{0:HH:mm:ss.fff}", DateTime.Now);
				string strThreadId = String.Format("0x{0:X}", Thread.CurrentThread.GetHashCode());

				string strMsgToOutput = String.Format("[{0}][{1}] {2}: {3}", strThreadId, strTime, strCaller, strMsg);
				Trace.WriteLine(strMsgToOutput, TraceCategory);
			}
			catch (Exception ex)
			{
				// A failure while building the line, such as a format string needing more
				// arguments than were given, is written as exception text instead of reaching the
				// caller.
				Trace.WriteLine(ex.ToString(), TraceCategory);
			}
		}

		private TraceHelper() {}
	}
}
