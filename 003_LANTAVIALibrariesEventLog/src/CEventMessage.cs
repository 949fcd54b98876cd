/*
 * Immutable log entry holding a level, text and event id; the Printf factories format the text
 * before building one.
 */
namespace LANTAVIA.Libraries.EventLog {
  public class CEventMessage {
    EventLogLevel m_Level = EventLogLevel.lgNone;
    string m_Text = string.Empty;
    int m_EventId = 0;

    private CEventMessage() {

    }

    public CEventMessage(EventLogLevel level, string text) {
      m_Level = level;
      m_Text = text;
    }

    /// <summary>
    /// Reuses the two-argument constructor, so messages built without an id keep EventId 0.
    /// </summary>
    public CEventMessage(EventLogLevel level, string text, int id) : this(level, text) {
      m_EventId = id;
    }

    public EventLogLevel Level { get { return m_Level; } }
    public string Text { get { return m_Text; } }
    public int EventId { get { return m_EventId; } }

    /// <summary>
    /// A null args array keeps format verbatim. An omitted args list arrives as an empty array, so
    /// string.Format still runs and literal braces must be escaped.
    /// </summary>
    public static CEventMessage Printf(EventLogLevel level, int eventId, string format, params object[] args) {
      string s = args == null ? format : string.Format(format, args);
      return new CEventMessage(level, s, eventId);
    }

    public static CEventMessage Printf(EventLogLevel level, string format, params object[] args) {
      string s = args == null ? format : string.Format(format, args);
      return new CEventMessage(level, s);
    }

  }
}
