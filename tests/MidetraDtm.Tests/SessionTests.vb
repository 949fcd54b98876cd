Option Strict On

Imports System.IO
Imports Xunit.Abstractions
Imports FFH1Channel
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.FDT.Comm_FF
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.CommunicationModel.FF
Imports ST = MIDETRA.DTM.FDT.Runtime.Comm.CRTCommPacket.RTCommSchemaType

''' <summary>Sessions of the DTM's communication controller against the FF H1 channel stand-in.</summary>
Public Class SessionTests

    ''' <summary>
    ''' The tracer is built in the constructor from xUnit's output helper. Every traced line is
    ''' therefore also shown in the test output.
    ''' </summary>
    Private m_Tracer As CTestTracer
    Private m_Factory As New CFFProtocolFactory()

    Public Sub New(ByVal aOutput As ITestOutputHelper)
        m_Tracer = New CTestTracer(aOutput)
    End Sub

    ''' <summary>
    ''' Find looks up a command of the context's data model by its description name.
    ''' </summary>
    Private Function Find(ByVal aContext As CRTContext, ByVal astrName As String) As CCommand
        Return CType(aContext.DataModel, CDtmDataModel).CommunicationModule.Commands.Find(Function(c As CCommand) c.Desc.Name = astrName)
    End Function

    ''' <summary>
    ''' Command wraps the named model command in a DTM command made by the shared factory, with no
    ''' fourth argument.
    ''' </summary>
    Private Function Command(ByVal aContext As CRTContext, ByVal astrName As String, ByVal abDownload As Boolean) As CDtmCommand
        Return m_Factory.CreateCommandObject(Find(aContext, astrName), abDownload, aContext, Nothing)
    End Function

    <Fact>
    Public Sub Session_ConnectsIdentifiesInitiatesAndDisconnects()
        Dim context As CRTContext = NewDtm(m_Tracer, 20)
        Dim protocol As CCommFFH1Protocol = CType(m_Factory.CreateCommProtocolObject(), CCommFFH1Protocol)
        Dim controller As New CDtmCommController(context, protocol, New CFFH1Channel())
        ' The context's SystemTag is written into the ConnectRequest, as asserted further down.
        context.SystemTag = "ST-1"
        ' One Connect call runs connect, SM identify and FMS initiate in turn. Afterwards the
        ' protocol holds the identified device id and no longer reports validation as pending.
        Assert.True(controller.Connect())
        Assert.Equal("4D44540D02-0001", protocol.DeviceId)
        Assert.False(protocol.ValidationNotFinished)
        Assert.True(controller.Transact(Command(context, "PRIMARY_VALUE", False)))
        Assert.True(controller.Disconnect())
        ' The trace holds the exchanged XML. The joined text must contain each request and
        ' response element of the session at least once.
        Dim steps As String = String.Join("", m_Tracer.Messages)
        For Each strElement As String In New String() {"ConnectRequest", "ConnectResponse", "SmIdentifyRequest", "SmIdentifyResponse", _
                "FmsInitiateRequest", "FmsInitiateResponse", "FmsReadRequest", "FmsReadResponse", "DisconnectRequest", "DisconnectResponse"}
            Assert.Contains("<" & strElement, steps)
        Next
        Assert.Contains("<ConnectRequest fdt:systemTag=""ST-1""", steps)
        Assert.Equal(0, m_Tracer.Count(ITracer.RTSeverity.Error))

        ' a validation command is read after FMS initiate, and the controller is told
        Find(context, "PRIMARY_VALUE").Value(0) = Nothing
        Assert.True(controller.Connect(New IRTCommand() {Command(context, "PRIMARY_VALUE", False)}))
        Assert.Equal(100.0F, Find(context, "PRIMARY_VALUE").Value(0))
        ' The "Info: " prefix comes from the tracer's severity formatting.
        Assert.Contains("Info: Connection validated.", m_Tracer.Messages)
    End Sub

    <Fact>
    Public Sub ReadResponseXML_ChecksTheReferencesAndTheDeviceIdentity()
        Dim context As CRTContext = NewDtm(m_Tracer, 20)
        ' Here the protocol is driven by hand. Each CreateRequestXML prepares what the following
        ' ReadResponseXML checks, so the calls must stay in this order.
        Dim protocol As CRTCommProtocol = m_Factory.CreateCommProtocolObject()
        protocol.CreateRequestXML(context, ST.CONNECT_REQUEST, Nothing)
        ' An empty communication reference in the connect response is refused.
        Assert.False(protocol.ReadResponseXML(context, ST.CONNECT_RESPONSE, Wrap("<ConnectResponse fftypes:communicationReference=""""/>"), Nothing))
        ' The accepted reference is then required on the identify response. It matches later in
        ' lower case and without braces, while a different reference (…002) is refused.
        Assert.True(protocol.ReadResponseXML(context, ST.CONNECT_RESPONSE, Wrap("<ConnectResponse fftypes:communicationReference=""{AAAAAAAA-0000-0000-0000-000000000001}""/>"), Nothing))
        Assert.Contains("SmIdentifyRequest", protocol.CreateRequestXML(context, ST.INIT_REQUEST, Nothing))
        Dim strEntry As String = "><SmIdentifyResponseEntry fdt:tag=""FT-4711"" fftypes:devID=""{0}""/></SmIdentifyResponse>"
        Assert.False(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<SmIdentifyResponse fftypes:communicationReference=""aaaaaaaa-0000-0000-0000-000000000002""" & String.Format(strEntry, "D1")), Nothing))
        ' An identify entry with an empty devID is refused even when the reference matches.
        Assert.False(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<SmIdentifyResponse fftypes:communicationReference=""aaaaaaaa-0000-0000-0000-000000000001""" & String.Format(strEntry, "")), Nothing))
        Assert.True(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<SmIdentifyResponse fftypes:communicationReference=""aaaaaaaa-0000-0000-0000-000000000001""" & String.Format(strEntry, "D1")), Nothing))
        ' After a successful identify, the next init request is FmsInitiateRequest. After a
        ' successful initiate it is an empty string, meaning no init step is left.
        Assert.Contains("FmsInitiateRequest", protocol.CreateRequestXML(context, ST.INIT_REQUEST, Nothing))
        Assert.False(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<FmsInitiateResponse fftypes:communicationReference=""""/>"), Nothing))
        Assert.True(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<FmsInitiateResponse fftypes:communicationReference=""F1""/>"), Nothing))
        Assert.Equal("", protocol.CreateRequestXML(context, ST.INIT_REQUEST, Nothing))
        ' a validation whose delegate cancels the connection is refused
        protocol.SetValidation(True, New IRTCommand() {Command(context, "PRIMARY_VALUE", False)}, Sub(aProtocol As CRTCommProtocol, ByRef abCancel As Boolean) abCancel = True)
        Assert.Contains("FmsReadRequest", protocol.CreateRequestXML(context, ST.INIT_REQUEST, Nothing))
        Assert.False(protocol.ReadResponseXML(context, ST.INIT_RESPONSE, Wrap("<FmsReadResponse fftypes:communicationReference=""F1""><fdt:CommunicationData byteArray=""42C8000080""/></FmsReadResponse>"), Nothing))
        ' a response of another FMS connection is refused
        Dim read As CDtmCommand = Command(context, "SETUP", False)
        ' A read transaction must be answered on the FMS reference F1 set by the initiate
        ' response, so a response on F2 is refused.
        Assert.Contains("FmsReadRequest", protocol.CreateRequestXML(context, ST.TRANSACTION_REQUEST, read))
        Assert.False(protocol.ReadResponseXML(context, ST.TRANSACTION_RESPONSE, Wrap("<FmsReadResponse fftypes:communicationReference=""F2""><fdt:CommunicationData byteArray=""00""/></FmsReadResponse>"), read))
    End Sub

    <Fact>
    Public Sub Commands_DeviceAndTransportErrorsGoToTheCommandStatus()
        Dim strFile As String = Path.GetTempFileName()
        ' The device file holds an object at index 1000 only, so the SETUP read of index 1001 has
        ' nothing to return.
        File.WriteAllText(strFile, "<Device nodeAddress=""20"" pdTag=""FT-4711"" deviceId=""D1""><Object index=""1000"" bytes=""00""/></Device>")
        Dim context As CRTContext = NewDtm(m_Tracer, 20)
        Dim controller As New CDtmCommController(context, m_Factory.CreateCommProtocolObject(), New CFFH1Channel(strFile))
        Assert.True(controller.Connect())
        Dim read As CDtmCommand = Command(context, "SETUP", False)
        ' The device error leaves CommunicationError at 0. It fills RespCodes and
        ' AdditionalDescription with the device's answer, and the transaction returns False.
        Assert.False(controller.Transact(read))
        Dim setup As CCommand = Find(context, "SETUP")
        Assert.Equal(New Byte() {6, 7}, setup.Status.RespCodes)
        Assert.Equal(0, setup.Status.CommunicationError)
        Assert.Equal("No object at index 1001.", setup.Status.AdditionalDescription)
        ' The file is no longer needed at this point, because the channel already connected from
        ' it.
        File.Delete(strFile)

        ' a transport failure: the session is gone
        Assert.True(controller.Disconnect())
        ' After Disconnect there is no session. The transaction fails with NotConnected, stored as
        ' its integer value together with a matching error text.
        Assert.False(controller.Transact(read))
        Assert.Equal(CInt(CRTCommPacket.RTCommErrorCode.NotConnected), setup.Status.CommunicationError)
        Assert.Equal("Communication error NotConnected.", setup.Status.CommunicationErrorText)
    End Sub

End Class
