/*
 * Public Trace methods pass a level and a stack-frame skip count to a shared filter, which
 * compares the level against a switch created on first use. Lines that pass go to WriteLineImpl,
 * which walks the stack to name the caller. Formatting failures are written as exception text
 * instead of propagating.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading;

/// <summary>
/// Static-only helper that writes "[thread][time] Type.Method: message" lines under the
/// QuabeTro.Common trace category.
/// </summary>
internal sealed class TraceHelper 
{
	// Methods
	private static void WriteLineIfLevel(int framesToIgnore, TraceLevel level, string format, params object[] args) 
	{
		// TraceLevel rises with detail, from Error 1 to Verbose 4, so a message more detailed than
		// the switch is dropped: with the switch at Warning, Info is skipped.
		if (level > Switch.Level) 
		{
			return;
		}
		WriteLineImpl(framesToIgnore, format, args);
	}
	private static void WriteLineImpl(int framesToIgnore, string format, params object[] args) 
	{
		try 
		{
			string type = "(unknown)";
			// Skipping framesToIgnore frames makes frame 0 the outside caller; from here,
			// WriteLineImpl, WriteLineIfLevel and a TraceXxx method account for 3 frames.
			StackTrace trace = new StackTrace(framesToIgnore, false);
			if (trace.FrameCount > 0) 
			{
				StackFrame frame = trace.GetFrame(0);
				MethodBase method = frame.GetMethod();
				if (method != null) 
				{
					type = method.DeclaringType.Name + "." + method.Name;
				}
			}
			string args2 = string.Format(format, args);

			// One clock read, with milliseconds zero-padded: 5 ms prints as "12:00:00.005".
			string time = string.Format("{0:HH:mm:ss.fff}", DateTime.Now);
			// The thread hash code is printed in hex, so 26 prints as 0x1A.
			string thread = string.Format("0x{0:X}", Thread.CurrentThread.GetHashCode());
			Trace.WriteLine(string.Format("[{0}][{1}] {2}: {3}", thread, time, type, args2), TraceCategory);
		
		} 
		catch (Exception e) 
		{
			// A bad format string or a failed stack lookup lands here, and the exception text is
			// written in place of the message.
			System.Diagnostics.Trace.WriteLine(e.ToString(), TraceCategory);
		}
	}

	public static string GetObjectString(object o) 
	{
		if (o != null) 
		{
			return o.ToString();
		}
		return "(NULL)";
	}

	public static void TraceError(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Error, format, args);
	}

	public static void TraceInfo(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Info, format, args);
	}

	public static void TraceVerbose(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Verbose, format, args);
	}

	public static void TraceForLevel(TraceLevel level, string format, params object[] args) 
	{
		if (level > Switch.Level) 
		{
			return;
		}
		// Only 2 frames sit above the caller here, WriteLineImpl and this method, because the
		// filter is repeated inline instead of calling WriteLineIfLevel.
		WriteLineImpl(2, format, args);
	}

	public static void TraceWarning(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Warning, format, args);
	}

	// Properties
	internal static TraceSwitch Switch 
	{
		get 
		{
			return InternalTraceSwitch.Switch;
		}
	}

	// Nested Types
	private sealed class InternalTraceSwitch : TraceSwitch 
	{
		// Fields
		private static InternalTraceSwitch _instance;

		// Constructors
		private InternalTraceSwitch() : base("QuabeTro.Common", "QuabeTro.Common") 
		{
		}

		// Properties
		public static InternalTraceSwitch Switch 
		{
			get 
			{
				if (_instance == null) 
				{
					lock (typeof(InternalTraceSwitch)) 
					{
						// Checked again under the lock so that concurrent first calls create just
						// one switch.
						if (_instance == null) 
						{
							// TraceSwitch takes its level from the configured switch named
							// QuabeTro.Common.
							_instance = new InternalTraceSwitch();
						}
					}
				}
				return _instance;
			}
		}
	}
	// Constructors
	private TraceHelper() 
	{
	}

	// Fields
	private const string TraceCategory = "QuabeTro.Common";
	private const string TraceSwitchName = "QuabeTro.Common";
}
