using System;
using System.Collections.Generic;
using LANTAVIA.Libraries.EventLog;
using Xunit;

namespace CoreLibraries.Tests
{
	public class CTraceLogTests
	{
		private class CListLog : IEventLog
		{
			public List<CEventMessage> m_Messages = new List<CEventMessage>();

			public void Report(CEventMessage eventMsg)
			{
				m_Messages.Add(eventMsg);
			}
		}

		// Each helper reports a message of its level; with no log nothing happens.
		[Fact]
		public void Tracing_ReportsEachLevelToTheLog()
		{
			CListLog log = new CListLog();
			CTraceLog.TraceCC(log, "{0}", 1);
			CTraceLog.TraceDebugCC(log, "{0}", 2);
			CTraceLog.TraceWarningCC(log, "{0}", 3);
			CTraceLog.TraceErrorCC(log, "{0}", 4);

			Assert.Equal(new[] { "lgInfo 1", "lgDebug 2", "lgWarning 3", "lgError 4" },
				log.m_Messages.ConvertAll(msg => msg.Level + " " + msg.Text));

			CTraceLog.TraceCC(null, "info {0}", 1);
			CTraceLog.TraceErrorCC(null, "{bad format");
			CTraceLog.TraceErrorExceptionCC(null, new InvalidOperationException());
		}

		// The exception text is reported as an error with its braces kept, with the source,
		// message and the outermost frame of the stack.
		[Fact]
		public void TraceErrorExceptionCC_DescribesTheThrownException()
		{
			CListLog log = new CListLog();
			try
			{
				throw new InvalidOperationException("bad {value}");
			}
			catch (Exception ex)
			{
				CTraceLog.TraceErrorExceptionCC(log, ex);
			}

			CEventMessage msg = Assert.Single(log.m_Messages);
			Assert.Equal(EventLogLevel.lgError, msg.Level);
			Assert.StartsWith("Source: CoreLibraries.Tests.", msg.Text);
			Assert.Contains("bad {value}", msg.Text);
			Assert.Contains("TraceErrorExceptionCC_DescribesTheThrownException", msg.Text);
			Assert.Contains(" Message: bad {value}.", msg.Text);
		}
	}
}
