Option Strict On

Imports Xunit.Abstractions
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Global.Tracing

''' <summary>The host's part: keeps (and shows) what the DTM traces and logs.</summary>
Public Class CTestTracer
    Implements ITracer

    ''' <summary>
    ''' Every reported message is kept in order as "Severity: text", which is the form that Count
    ''' and the tests search.
    ''' </summary>
    Public Messages As New List(Of String)
    Private m_Output As ITestOutputHelper

    ''' <summary>
    ''' Without an output helper the tracer only collects messages, which is how the single-argument
    ''' tests use it.
    ''' </summary>
    Public Sub New(Optional ByVal aOutput As ITestOutputHelper = Nothing)
        m_Output = aOutput
    End Sub

    Public Sub ReportMessage(ByVal astrMessage As String, ByVal aSeverity As ITracer.RTSeverity) Implements ITracer.ReportMessage
        Messages.Add(aSeverity.ToString() & ": " & astrMessage)
        If m_Output IsNot Nothing Then m_Output.WriteLine(aSeverity.ToString() & ": " & astrMessage)
    End Sub

    ''' <summary>
    ''' An exception is logged at Error severity with its full ToString text.
    ''' </summary>
    Public Sub ReportException(ByVal ex As Exception) Implements ITracer.ReportException
        ReportMessage(ex.ToString(), ITracer.RTSeverity.Error)
    End Sub

    ''' <summary>
    ''' Count matches the "Severity:" prefix, colon included, so a severity name that merely starts
    ''' another name is not counted as it.
    ''' </summary>
    Public Function Count(ByVal aSeverity As ITracer.RTSeverity) As Integer
        Return Messages.FindAll(Function(s As String) s.StartsWith(aSeverity.ToString() & ":")).Count
    End Function
End Class

Public Module TestSetup
    ''' <summary>
    ''' The root declares the default FF H1 namespace plus the fdt, fftypes and fms prefixes that
    ''' the packet bodies use.
    ''' </summary>
    Public Const ROOT As String = "<FDT xmlns=""urn:fdt:ffh1"" xmlns:fdt=""urn:fdt:datatypes"" xmlns:fftypes=""urn:fdt:ffh1-types"" xmlns:fms=""urn:fdt:fms"">"

    ''' <summary>
    ''' Wrap makes a bare body a complete document. ReadXML and ReadResponseXML then get the element
    ''' as the root's first child.
    ''' </summary>
    Public Function Wrap(ByVal astrBody As String) As String
        Return ROOT & astrBody & "</FDT>"
    End Function

    ''' <summary>A DTM as the frame starts it: context from the output folder, FF factory, new instance at a node.</summary>
    Public Function NewDtm(ByVal aTracer As CTestTracer, ByVal anNodeId As Integer) As CRTContext
        Dim context As New CRTContext(AppDomain.CurrentDomain.BaseDirectory, aTracer)
        ' The data model must be assigned to the context before InitNew runs on it.
        context.DataModel = New CFFProtocolFactory().CreateDataModelObject(context)
        ' Every DTM built here has node name FT-4711 and VFD tag VFD1, and only the node id
        ' varies.
        CType(context.DataModel, CDtmDataModel).InitNew(New CRTDtmInit() With {.NodeName = "FT-4711", .NodeId = anNodeId, .VfdTag = "VFD1"})
        Return context
    End Function
End Module
