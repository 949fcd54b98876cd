/*
 * Static helpers that turn a format string or an exception into a CEventMessage at a fixed level
 * and hand it to a caller-supplied IEventLog. Each CC method does nothing when the log is null.
 * Exception reports are built by ExceptionDescription and reach Printf with a null args array, so
 * braces in exception text are not parsed as format items.
 */
using System;


namespace LANTAVIA.Libraries.EventLog {
  public class CTraceLog {

    const int cMsgInfo = 1;
    const int cMsgDebug = 2;
    const int cMsgWarning = 3;
    const int cMsgError = 4;
    const int cMsgCritical = 5;

    static readonly CTraceLog m_TraceLog = new CTraceLog();

    /// <summary>
    /// Builds a multi-line summary from the exception's source, type and target site. The Function
    /// entry is only the text after the last "at " in the stack trace, found by marking each "at "
    /// with § and keeping the final split part.
    /// </summary>
    private static string ExceptionDescription(System.Exception ex, string additionalMsg) {
      string stack = ex.StackTrace;
      stack = stack.Replace("at ", "§");
      string[] parts = stack.Split(new char[] { '§' });
      stack = parts[parts.Length - 1];
 
      string format = "Source: {0}.\n ExceptionType: {1}.\n TargetSite: {2}.\n Function: {3}{4}.";

      // Example: additionalMsg "timeout" ends the summary with "Function: <text> Message:
      // timeout."; an empty one ends it right after the stack text.
      if (additionalMsg != string.Empty) {
        additionalMsg = " Message: " + additionalMsg;
      }

      return string.Format(format, ex.Source, ex.GetType(), ex.TargetSite, stack, additionalMsg);
    }

    /// <summary>
    /// Report an informational message to the given log
    /// </summary>
    public static void TraceCC(IEventLog eventLog, string format, params object[] args) {

      if (eventLog != null) {
        eventLog.Report(CEventMessage.Printf(EventLogLevel.lgInfo, format, args));
      }
    }

    public static void Trace(string format, params object[] args) {
      string s = string.Format(format, args);
    }

    /// <summary>
    /// Report a debug message to the given log
    /// </summary>
    public static void TraceDebugCC(IEventLog eventLog, string format, params object[] args) {
      if (eventLog != null) {
        eventLog.Report(CEventMessage.Printf(EventLogLevel.lgDebug, format, args));
      }
    }
    /// <summary>
    /// Report a warning message to the given log
    /// </summary>
    public static void TraceWarningCC(IEventLog eventLog, string format, params object[] args) {
      if (eventLog != null) {
        eventLog.Report(CEventMessage.Printf(EventLogLevel.lgWarning, format, args));
      }
    }

    public static void TraceWarning(string format, params object[] args) {
      string s = string.Format(format, args);
    }
    /// <summary>
    /// Report an error message to the given log
    /// </summary>
    public static void TraceErrorCC(IEventLog eventLog, string format, params object[] args) {
      if (eventLog != null) {
        eventLog.Report(CEventMessage.Printf(EventLogLevel.lgError, format, args));
      }
    }

    public static void TraceError(string format, params object[] args) {
      string s = string.Format(format, args);
    }

    /// <summary>
    /// Print Exception Message
    /// </summary>
    public static void TraceErrorExceptionCC(IEventLog eventLog, System.Exception ex) {
      if (eventLog != null) {
        // The cast passes a null args array rather than a one-element one, so the exception
        // description is not run through string.Format a second time.
        eventLog.Report(CEventMessage.Printf(EventLogLevel.lgError, ExceptionDescription(ex, ex.Message), (object[])null));
      }
    }

    public static void TraceErrorException(System.Exception ex) {
    }

  }
}
