/*
 * Writes diagnostic lines under the "QuabeTro.Constable" trace category, filtered by a lazily
 * created TraceSwitch of the same name. Each public Trace method compares its level with the
 * switch's level, then builds a line from three parts: the calling method's Type.Method name,
 * found by skipping a fixed number of stack frames, a timestamp, and a thread identifier. An
 * exception raised while building the line is caught, and its text is written in place of the
 * message.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.Reflection;

#region Class: TraceHelper
internal sealed class TraceHelper
{
	private const string TraceCategory = "QuabeTro.Constable";
	private const string TraceSwitchName = "QuabeTro.Constable";

    public static string GetObjectString(object o) 
    {
        // Renders null as "(NULL)" so it can be used directly as a format argument.
        return (o == null) ? "(NULL)" : o.ToString();
    }

	#region Conditional Methods

	/// <summary>
	/// Skipping 3 frames passes over WriteLineImpl, WriteLineIfLevel and this method, so frame 0 is
	/// whoever called TraceError.
	/// </summary>
	public static void TraceError(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Error, format, args);
	}

	public static void TraceWarning(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Warning, format, args);
	}

	public static void TraceInfo(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Info, format, args);
	}

	public static void TraceVerbose(string format, params object[] args) 
	{
		WriteLineIfLevel(3, TraceLevel.Verbose, format, args);
	}

	#endregion

	#region Private Helpers
	/// <summary>
	/// Skips only 2 frames because just WriteLineImpl and this method sit above the caller.
	/// </summary>
	public static void TraceForLevel(TraceLevel level, string format, params object[] args) 
	{
		// TraceLevel runs Off=0, Error=1, Warning=2, Info=3, Verbose=4. With the switch at
		// Warning, Error and Warning pass but Info (3 > 2) is dropped.
		if (level > Switch.Level) return;

		WriteLineImpl(2, format, args);
	}

	private static void WriteLineIfLevel(int framesToIgnore, TraceLevel level, string format, params object[] args)
	{
		if (level > Switch.Level) return;

		WriteLineImpl(framesToIgnore, format, args);
	}

	private static void WriteLineImpl(int framesToIgnore, string format, params object[] args) 
	{
        try 
        {
            const string UnknownCallerName = "(unknown)";

            string calledBy = UnknownCallerName;

            StackTrace stackTrace = new StackTrace(framesToIgnore, false);

            // If no frames remain after skipping, the caller stays "(unknown)".
            if(stackTrace.FrameCount > 0)
            {
                StackFrame stackFrame = stackTrace.GetFrame(0);
                MethodBase method = stackFrame.GetMethod();

                if(method != null)
                {
                    // Here we use the Name property of Type and Method only.
                    // Never use their FullName/ToString counterpart because they are incredible slow.
                    calledBy = method.DeclaringType.Name + "." + method.Name;
                }
            }

            string message = string.Format(format, args);
            string ts = string.Format("{0:HH:mm:ss.fff}", DateTime.Now);
            // The thread's hash code is shown in hex; for example, 26 appears as 0x1A.
            string thisId = string.Format("0x{0:X}", Thread.CurrentThread.GetHashCode());

            // Produces lines shaped like "[0x1A][time] Type.Method: message".
            Trace.WriteLine(string.Format("[{0}][{1}] {2}: {3}", thisId, ts, calledBy, message), TraceCategory);
        } 
        catch(Exception e) 
        {
            Trace.WriteLine(e.ToString(), TraceCategory);
        }
	}

	/// <summary>
	/// Its name and description are both TraceSwitchName, and TraceSwitch reads its level from that
	/// configured name.
	/// </summary>
	private sealed class InternalTraceSwitch : TraceSwitch
	{
		private static InternalTraceSwitch _instance;

		private InternalTraceSwitch() : base(TraceSwitchName, TraceSwitchName) {}

		public static InternalTraceSwitch Switch
		{
			get
			{
				// Double-checked locking creates a single shared switch even when several threads
				// race on first use.
				if (_instance == null)
				{
					lock (typeof(InternalTraceSwitch))
					{
						if (_instance == null)
						{						
							_instance = new InternalTraceSwitch();
						}
					}
				}
				return _instance;
			}
		}
	}

	/// <summary>
	/// Exposes the singleton as a plain TraceSwitch for the level checks above.
	/// </summary>
	internal static TraceSwitch Switch
	{
		get { return InternalTraceSwitch.Switch; }
	}
	#endregion

	private TraceHelper() {}
}
#endregion
