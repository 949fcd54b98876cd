Option Strict On
Option Explicit On

Namespace Global.MIDETRA.DTM.Global.Tracing

    ''' <summary>
    ''' receiver of the DTM's traces: messages of a severity and exceptions
    ''' </summary>
    Public Interface ITracer

        ''' <summary>
        ''' severity of a traced message
        ''' </summary>
        Enum RTSeverity
            Info = 0
            Warning = 1
            [Error] = 2
        End Enum

        ''' <summary>
        ''' report a message
        ''' </summary>
        ''' <param name="astrMessage">text of the message</param>
        ''' <param name="aSeverity">its severity</param>
        Sub ReportMessage(ByVal astrMessage As String, ByVal aSeverity As RTSeverity)

        ''' <summary>
        ''' report an exception
        ''' </summary>
        ''' <param name="ex">the exception</param>
        Sub ReportException(ByVal ex As Exception)

    End Interface

End Namespace
