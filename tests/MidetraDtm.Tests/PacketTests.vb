Option Strict On

Imports System.Xml
Imports MIDETRA.DTM.FDT.Comm_FF
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Global.Tracing
Imports ST = MIDETRA.DTM.FDT.Runtime.Comm.CRTCommPacket.RTCommSchemaType

Public Class PacketTests

    ''' <summary>
    ''' The tracer and context are shared by every call in one test, so logged errors accumulate.
    ''' The error counts asserted below are running totals.
    ''' </summary>
    Private m_Tracer As New CTestTracer()
    Private m_Context As New CRTContext(AppDomain.CurrentDomain.BaseDirectory, m_Tracer)

    ''' <summary>
    ''' Build parses the generated text and returns the root's first child, which is the request
    ''' element itself. Its name, attributes and children can then be asserted directly.
    ''' </summary>
    Private Function Build(ByVal aPacket As CCommFFH1Packet, ByVal aType As ST) As XmlElement
        Dim doc As New XmlDocument()
        doc.LoadXml(aPacket.CreateXML(m_Context, aType))
        Return CType(doc.DocumentElement.FirstChild, XmlElement)
    End Function

    <Fact>
    Public Sub CreateXML_BuildsEachRequestFromItsForm()
        ' The packet carries two references. CommunicationReference goes on the connect,
        ' disconnect, SM identify and abort elements, while FmsCommunicationReference goes on the
        ' FMS read and write requests, as the C1 and F1 checks below show.
        Dim packet As New CCommFFH1Packet() With {.CommunicationReference = "C1", .FmsCommunicationReference = "F1", _
            .NodeId = 20, .Selector = 3, .PDTag = "FT-4711", .VfdTag = "VFD1", .Index = 1001}
        Assert.Equal("ConnectRequest", Build(packet, ST.CONNECT_REQUEST).LocalName)
        ' The fdt:systemTag attribute is written only once SystemTag has been set.
        Assert.False(Build(packet, ST.CONNECT_REQUEST).HasAttribute("systemTag", "urn:fdt:datatypes"))
        packet.SystemTag = "DTM1"
        Assert.Equal("DTM1", Build(packet, ST.CONNECT_REQUEST).GetAttribute("systemTag", "urn:fdt:datatypes"))
        Dim request As XmlElement = Build(packet, ST.DISCONNECT_REQUEST)
        Assert.Equal("DisconnectRequest|C1", request.LocalName & "|" & request.GetAttribute("communicationReference", "urn:fdt:ffh1-types"))
        ' For INIT_REQUEST, CommInitPhase chooses the element. SmIdentify writes SmIdentifyRequest
        ' with a DataLinkAddress child, while FmsInitiate writes FmsInitiateRequest with the PD
        ' tag and the VFD tag.
        packet.CommInitPhase = CCommFFH1Packet.CommInitType.citSmIdentify
        request = Build(packet, ST.INIT_REQUEST)
        Assert.Equal("SmIdentifyRequest", request.LocalName)
        ' The first child is the data link address, and its nodeId and selector attributes carry
        ' no namespace. Node 20 with selector 3 therefore reads "20|3".
        Assert.Equal("20|3", CType(request.FirstChild, XmlElement).GetAttribute("nodeId") & "|" & CType(request.FirstChild, XmlElement).GetAttribute("selector"))
        packet.CommInitPhase = CCommFFH1Packet.CommInitType.citFmsInitiate
        request = Build(packet, ST.INIT_REQUEST)
        Assert.Equal("FmsInitiateRequest|FT-4711", request.LocalName & "|" & request.GetAttribute("tag", "urn:fdt:datatypes"))
        Assert.Contains("vfdTag=""VFD1""", request.OuterXml)
        ' COMM_TERMINATE is written as an Abort element.
        Assert.Equal("Abort", Build(packet, ST.COMM_TERMINATE).LocalName)

        ' a read without subIndex and data leaves both elements out; set, they are written
        request = Build(packet, ST.TRANSACTION_REQUEST)
        ' A TRANSACTION_REQUEST becomes an FmsReadRequest on the FMS reference F1, with the index
        ' nested inside the element.
        Assert.Equal("FmsReadRequest|F1", request.LocalName & "|" & request.GetAttribute("communicationReference", "urn:fdt:ffh1-types"))
        Assert.Contains("index=""1001""", request.OuterXml)
        Assert.DoesNotContain("SubIndex", request.OuterXml)
        Assert.DoesNotContain("CommunicationData", request.OuterXml)
        packet.SubIndex = 2
        ' The data bytes are written as two upper-case hex digits each, so {1, &HAB} becomes
        ' byteArray "01AB". A nonzero SubIndex becomes the subIndex attribute.
        packet.CommData = New CRTByteStream() With {.Bytes = New Byte() {1, &HAB}}
        request = Build(packet, ST.INVOKE_REQUEST)
        Assert.Equal("FmsWriteRequest", request.LocalName)
        Assert.Contains("subIndex=""2""", request.OuterXml)
        Assert.Contains("byteArray=""01AB""", request.OuterXml)
        Assert.Equal(0, m_Tracer.Count(ITracer.RTSeverity.Error))

        ' an undefined init phase, or a type that is no request, gives "" and a logged error
        packet.CommInitPhase = CCommFFH1Packet.CommInitType.citUndefinied
        ' Each failed call returns an empty string and logs one error, so the two failures here
        ' raise the error count from 0 to 2.
        Assert.Equal("", packet.CreateXML(m_Context, ST.INIT_REQUEST))
        Assert.Equal("", packet.CreateXML(m_Context, ST.stH1ReadResponse))
        Assert.Equal(2, m_Tracer.Count(ITracer.RTSeverity.Error))
        ' CreateXML stores the requested type in SchemaCommType even when it cannot build that
        ' request.
        Assert.Equal(ST.stH1ReadResponse, packet.SchemaCommType)
    End Sub

    ''' <summary>
    ''' Read wraps the body in the namespace root and asserts that ReadXML succeeded, with the body
    ''' as the failure message. It then returns the filled packet.
    ''' </summary>
    Private Function Read(ByVal astrBody As String) As CCommFFH1Packet
        Dim packet As New CCommFFH1Packet()
        Assert.True(packet.ReadXML(Wrap(astrBody), m_Context), astrBody)
        Return packet
    End Function

    <Fact>
    Public Sub ReadXML_ReadsEachElementIntoThePacket()
        ' Both sides concatenate the enum in the same way, so a single string checks the schema
        ' type and the reference together.
        Dim p As CCommFFH1Packet = Read("<ConnectResponse fftypes:communicationReference=""C1""/>")
        Assert.Equal(ST.CONNECT_RESPONSE & "C1", p.SchemaCommType & p.CommunicationReference)
        Assert.Equal(ST.DISCONNECT_RESPONSE, Read("<DisconnectResponse fftypes:communicationReference=""C1""/>").SchemaCommType)
        Assert.Equal("DTM1", Read("<ConnectRequest fdt:systemTag=""DTM1""/>").SystemTag)
        Assert.Equal(ST.DISCONNECT_REQUEST, Read("<DisconnectRequest fftypes:communicationReference=""C1""/>").SchemaCommType)
        ' An SmIdentifyResponse takes the tag and the devID from its entry child into PDTag and
        ' DeviceId. It also sets the init phase to SmIdentify.
        p = Read("<SmIdentifyResponse fftypes:communicationReference=""C1""><SmIdentifyResponseEntry fdt:tag=""FT-4711"" fftypes:devID=""D1""/></SmIdentifyResponse>")
        Assert.Equal(ST.INIT_RESPONSE & "FT-4711D1", p.SchemaCommType & p.PDTag & p.DeviceId)
        Assert.Equal(CCommFFH1Packet.CommInitType.citSmIdentify, p.CommInitPhase)
        ' Requests can be read back as well. Node and selector come from DataLinkAddress, so 20
        ' and 3 give "203" after the type.
        p = Read("<SmIdentifyRequest fftypes:communicationReference=""C1""><fftypes:DataLinkAddress nodeId=""20"" selector=""3""/></SmIdentifyRequest>")
        Assert.Equal(ST.INIT_REQUEST & "203", p.SchemaCommType & p.NodeId & p.Selector)
        ' The reference of an FmsInitiateResponse goes into FmsCommunicationReference rather than
        ' CommunicationReference, and the phase becomes FmsInitiate.
        p = Read("<FmsInitiateResponse fftypes:communicationReference=""F1""/>")
        Assert.Equal(CCommFFH1Packet.CommInitType.citFmsInitiate & "F1", p.CommInitPhase & p.FmsCommunicationReference)
        p = Read("<FmsInitiateRequest fftypes:communicationReference=""C1"" fdt:tag=""T""><fftypes:DataLinkAddress nodeId=""20"" selector=""0""/><fftypes:VfdTag vfdTag=""V""/></FmsInitiateRequest>")
        Assert.Equal("TV20", p.PDTag & p.VfdTag & p.NodeId)
        ' The hex byteArray "0A0B" is turned back into the bytes {10, 11}.
        p = Read("<FmsReadResponse fftypes:communicationReference=""F1""><fdt:CommunicationData byteArray=""0A0B""/></FmsReadResponse>")
        Assert.Equal(New Byte() {10, 11}, p.CommData.Bytes)
        Assert.Equal(ST.TRANSACTION_RESPONSE, p.SchemaCommType)
        ' The index is read from Index nested in AccessSpecificationVar, and the subindex from the
        ' SubIndex element. Index 1001 and subindex 2 concatenate to "10012".
        p = Read("<FmsReadRequest fftypes:communicationReference=""F1""><fms:AccessSpecificationVar><fftypes:Index fdt:index=""1001""/></fms:AccessSpecificationVar><fftypes:SubIndex subIndex=""2""/></FmsReadRequest>")
        Assert.Equal("10012", p.Index & "" & p.SubIndex)
        ' the same packet, a request without a SubIndex: 0
        Assert.True(p.ReadXML(Wrap("<FmsWriteRequest fftypes:communicationReference=""F1""><fms:AccessSpecificationVar><fftypes:Index fdt:index=""7""/></fms:AccessSpecificationVar><fdt:CommunicationData byteArray=""FF""/></FmsWriteRequest>"), m_Context))
        Assert.Equal(ST.INVOKE_REQUEST & "70255", p.SchemaCommType & p.Index & p.SubIndex & p.CommData.Bytes(0))
        ' For an FmsStandardResponse, responseType picks the schema type. FmsWrite gives
        ' INVOKE_RESPONSE, and FmsAbort gives COMM_TERMINATE, just as an Abort element does.
        Assert.Equal(ST.INVOKE_RESPONSE, Read("<FmsStandardResponse fftypes:communicationReference=""F1"" responseType=""FmsWrite""/>").SchemaCommType)
        Assert.Equal(ST.COMM_TERMINATE, Read("<FmsStandardResponse fftypes:communicationReference=""F1"" responseType=""FmsAbort""/>").SchemaCommType)
        Assert.Equal(ST.COMM_TERMINATE, Read("<Abort fftypes:communicationReference=""C1""/>").SchemaCommType)
        ' An FmsServiceError is read as SYS_MNG_ERROR. It takes the error class and code from
        ' ErrorInfo and trims the additionalDescription, so " none " becomes "none".
        p = Read("<FmsServiceError fftypes:communicationReference=""F1""><OdErrorType><ErrorInfo errorClass=""6"" errorCode=""7"" additionalDescription="" none ""/></OdErrorType></FmsServiceError>")
        Assert.Equal(ST.SYS_MNG_ERROR & "67none", p.SchemaCommType & p.ErrorInfo.ErrorClass & p.ErrorInfo.ErrorCode & p.ErrorInfo.AdditionalDescription)
        ' An FmsInitiateError keeps its communication reference and reads additionalCode along
        ' with class and code.
        p = Read("<FmsInitiateError fftypes:communicationReference=""C1""><CommonErrorType><ErrorInfo errorClass=""1"" errorCode=""2"" additionalCode=""3""/></CommonErrorType></FmsInitiateError>")
        Assert.Equal("C1123", p.CommunicationReference & p.ErrorInfo.ErrorClass & p.ErrorInfo.ErrorCode & p.ErrorInfo.AdditionalCode)
        ' An SmStandardResponse is also read as SYS_MNG_ERROR, with its reasonCode and smServiceID
        ' in SmStandardResponse.
        p = Read("<SmStandardResponse fftypes:communicationReference=""C1"" reasonCode=""R"" fftypes:smServiceID=""S""/>")
        Assert.Equal(ST.SYS_MNG_ERROR & "RS", p.SchemaCommType & p.SmStandardResponse.ReasonCode & p.SmStandardResponse.SmServiceId)
        Assert.Equal(0, m_Tracer.Count(ITracer.RTSeverity.Error))
        ' A CommunicationError element parses its name into RTCommErrorCode. ReadXML still returns
        ' True, but the error itself is logged, which is the one error counted here.
        p = Read("<CommunicationError communicationError=""NotConnected"" description=""gone""/>")
        Assert.Equal(ST.COMM_ERROR_INFO, p.SchemaCommType)
        Assert.Equal(CRTCommPacket.RTCommErrorCode.NotConnected, p.CommErrorInfo.CommunicationError)
        Assert.Equal(1, m_Tracer.Count(ITracer.RTSeverity.Error))
    End Sub

    ''' <summary>
    ''' Each of the five bodies is refused with ReadXML returning False, and each logs exactly one
    ''' error. The bodies are an unknown element, an errorClass of 40000, a byteArray that is not
    ''' hex, a non-numeric nodeId, and a response without communicationReference.
    ''' </summary>
    <Fact>
    Public Sub ReadXML_RefusesUnknownElementsAndBadNumbers()
        Dim packet As New CCommFFH1Packet()
        Assert.False(packet.ReadXML(Wrap("<FmsNothing/>"), m_Context))
        ' The first logged message names the unknown element, so the trace shows what was refused.
        Assert.Contains("FmsNothing", m_Tracer.Messages(0))
        Assert.False(packet.ReadXML(Wrap("<FmsServiceError fftypes:communicationReference=""F1""><OdErrorType><ErrorInfo errorClass=""40000"" errorCode=""1""/></OdErrorType></FmsServiceError>"), m_Context))
        Assert.False(packet.ReadXML(Wrap("<FmsReadResponse fftypes:communicationReference=""F1""><fdt:CommunicationData byteArray=""XYZ""/></FmsReadResponse>"), m_Context))
        Assert.False(packet.ReadXML(Wrap("<SmIdentifyRequest fftypes:communicationReference=""C1""><fftypes:DataLinkAddress nodeId=""x"" selector=""0""/></SmIdentifyRequest>"), m_Context))
        Assert.False(packet.ReadXML(Wrap("<FmsInitiateResponse/>"), m_Context))
        Assert.Equal(5, m_Tracer.Count(ITracer.RTSeverity.Error))
    End Sub

End Class
