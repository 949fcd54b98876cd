using System;
using LANTAVIA.Libraries.Core;
using LANTAVIA.Libraries.EventLog;

namespace CoreLibraries
{
	/// <summary>
	/// Example of the core libraries: traces through CTraceLog into a log that prints, then parses
	/// each text given on the command line (or a few of its own), converts it and compares it
	/// with the first one.
	/// </summary>
	class Program
	{
		private class CConsoleLog : IEventLog
		{
			public void Report(CEventMessage eventMsg)
			{
				Console.WriteLine("[{0}] {1}", eventMsg.Level, eventMsg.Text);
			}
		}

		static void Main(string[] args)
		{
			IEventLog log = new CConsoleLog();
			string[] texts = args.Length > 0 ? args : new[] { "1.234,5", "1234.75", "1,5", "-INF", "abc" };
			CTraceLog.TraceCC(log, "Parsing {0} values", texts.Length);

			CVariantValue first = CVariantValue.Parse(texts[0], TypeCode.Double);
			CValueInterval interval = new CValueInterval(0.5);
			foreach (string text in texts)
			{
				CVariantValue val = CVariantValue.Parse(text, TypeCode.Double);
				CTraceLog.TraceDebugCC(log, "'{0}' looks like {1}", text, CVariantValue.TypeToParse(text));
				if (val.IsEmpty)
				{
					CTraceLog.TraceWarningCC(log, "'{0}' is no number", text);
					continue;
				}

				CVariantValue asInt = new CVariantValue(TypeCode.Int32);
				string intText = "fails";
				if (asInt.SetConvertValue(val) != CVariantValue.eConvertValue.pvFailed)
					intText = asInt.ToAnsiString() + " (bit 0: " + asInt.PleaseABit(0) + ")";
				Console.WriteLine("{0,-8} Double {1,-8} Int32 {2,-14} against {3}: {4}, within 0.5: {5}",
					text, val.ToAnsiString(), intText, first.ToAnsiString(),
					CVariantValue.Compare(val, first), val.CompareInterval(first, interval));
			}

			try
			{
				CVariantValue.Parse(null, TypeCode.Double);
			}
			catch (Exception ex)
			{
				CTraceLog.TraceErrorExceptionCC(log, ex);
			}
		}
	}
}
