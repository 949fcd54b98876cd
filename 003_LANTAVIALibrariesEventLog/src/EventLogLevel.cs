/*
 * Severity tags for messages; numeric values do not follow severity order.
 */
namespace LANTAVIA.Libraries.EventLog {
  public enum EventLogLevel { 
    lgNone = 0,  
    lgInfo = 1, 
    lgWarning = 2, 
    lgError = 3, 
    lgCritical = 4, 
    lgEmerg = 5, 
    lgDebug = 6, 
    lgConsole=7 }
}
