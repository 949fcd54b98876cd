/*
 * Sink contract: implementations receive each reported CEventMessage through Report.
 */
namespace LANTAVIA.Libraries.EventLog {
  public interface IEventLog {
    void Report(CEventMessage eventMsg);
  }
}
