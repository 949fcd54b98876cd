' Builds and parses the XML messages for FF H1 communication, as a packet class on top of
' CRTCommPacket. To send, a caller fills the public fields (references, tags, node address, index,
' subindex, CommData, CommInitPhase) and calls CreateXML with a schema type, which picks a
' template and writes those fields into it. ReadXML goes the other way: it decides the message
' kind from the first element under the root, then sets SchemaCommType and whichever fields that
' element carries. Two nested structures hold the details of FMS errors and of System Management
' responses; each can read itself from a node, test whether it is empty and log itself. The
' private byte stream is created on the first read that carries data and is reused by every later
' one.
Option Explicit On
Option Strict On

Imports System
Imports System.Xml
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm

Namespace FDT.Comm_FF

  ''' <summary>
  ''' Implementation of FF H1 Communication packet
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)> _
  Public Class CCommFFH1Packet
      Inherits CRTCommPacket

    ''' <summary>
    ''' Type of communication initialisation
    ''' </summary>
    Public Enum CommInitType As Integer
      ''' <summary>
      ''' ClearMyClassFields and ReadXML both reset the phase to this zero value. CreateXML rejects
      ''' an initiate request while the phase is still this value, so a caller must choose one of
      ''' the other two first.
      ''' </summary>
      citUndefinied = 0
      ''' <summary>
      ''' SmIdentify and FmsInitiate pick different templates for the same stH1InitiateRequest
      ''' schema type, and ReadXML sets the phase from whichever initiate element arrived.
      ''' </summary>
      citSmIdentify = 1
      citFmsInitiate = 2
    End Enum

    ''' <summary>
    ''' FF communication error
    ''' </summary>
    Public Structure FFErrorInfo

      ''' <summary>
      ''' ReadFromNode fills these from the ErrorInfo element of an FMS error; after Clear all four
      ''' are zero or empty, which is exactly what IsEmpty tests.
      ''' </summary>
      Public ErrorClass As Short
      Public ErrorCode As Short
      Public AdditionalCode As Integer
      Public AdditionalDescription As String

      Public Sub Clear()
        ErrorClass = 0
        ErrorCode = 0
        AdditionalCode = 0
        AdditionalDescription = String.Empty
      End Sub

      Public Sub ReadFromNode(ByVal aXMLHelpers As CRTXmlHelpers, ByVal aNode As XmlNode)
        With aXMLHelpers
          ' errorClass and errorCode are read with the last flag True, the two additional
          ' attributes with False. CShort throws on text that is not a number or lies outside
          ' -32768..32767; when called from ReadXML, that exception ends in its catch, which logs
          ' it and returns False.
          ErrorClass = CShort(.ReadAttribute("errorClass", aNode, vbNullString, True))
          ErrorCode = CShort(.ReadAttribute("errorCode", aNode, vbNullString, True))
          AdditionalCode = CInt(.ReadAttribute("additionalCode", aNode, vbNullString, False))
          ' The value goes through NothingToEmptyString before Trim, since calling Trim on Nothing
          ' would throw.
          AdditionalDescription = CRTConvStr.NothingToEmptyString(.ReadAttribute("additionalDescription", aNode, vbNullString, False)).Trim()
        End With
      End Sub

      Public Function IsEmpty() As Boolean
        ' VB string equality treats Nothing and "" as equal, so a description that was never
        ' assigned still counts as empty.
        Return ((ErrorClass = 0) AndAlso
                (ErrorCode = 0) AndAlso
                (AdditionalCode = 0) AndAlso
                (AdditionalDescription = ""))
      End Function

      Public Sub LogErrorMessage(ByVal aRTContext As CRTContext)
        ' Fills the shared unexpected-service-response message with the structure's own type name,
        ' the class, the code and the description; AdditionalCode does not appear in the message.
        aRTContext.LogErrorMessage(String.Format(aRTContext.GetRuntimeDictionaryMessage("comm_unexpected_service_response"), _
             Me.GetType().Name, ErrorClass, ErrorCode, AdditionalDescription))
      End Sub

    End Structure

    ''' <summary>
    ''' System Management standard response
    ''' </summary>
    Public Structure FFSmStandardResponse
      Public ReasonCode As String
      Public SmServiceId As String

      Public Sub Clear()
        ReasonCode = String.Empty
        SmServiceId = String.Empty
      End Sub

      Public Sub ReadFromNode(ByVal aXMLHelpers As CRTXmlHelpers, ByVal aNode As XmlNode)
        With aXMLHelpers
          ReasonCode = .ReadAttribute("reasonCode", aNode, vbNullString, True)
          SmServiceId = .ReadAttribute("fftypes:smServiceID", aNode, vbNullString, True)
        End With
      End Sub

      Public Sub LogErrorMessage(ByVal aRTContext As CRTContext)
        ' Uses the same dictionary message as FFErrorInfo, with the service id in the first slot,
        ' empty strings in the two code slots and the reason code in the description slot.
        aRTContext.LogErrorMessage(String.Format(aRTContext.GetRuntimeDictionaryMessage("comm_unexpected_service_response"), _
               SmServiceId, "", "", ReasonCode))

      End Sub

      Public Function IsEmpty() As Boolean
        ' After a ReadXML, True means the message was not an SmStandardResponse, since every read
        ' clears both strings first, or that it carried empty values.
        Return ((ReasonCode = "") AndAlso (SmServiceId = ""))
      End Function
    End Structure

    ''' <summary>
    ''' CreateXML writes this into the fmsCommunicationReference slot, separately from the inherited
    ''' CommunicationReference. ReadXML fills one or the other depending on the element:
    ''' FmsServiceError sets this one, while SmStandardResponse sets the inherited one.
    ''' </summary>
    Public FmsCommunicationReference As String
    Public NodeId As Integer
    Public PDTag As String
    Public VfdTag As String
    Public Selector As Integer
    Public DeviceId As String
    Public Index As Integer
    ''' <summary>
    ''' Zero means no subindex. CreateXML then removes the subIndex element, and ReadXML stores 0
    ''' when the element is absent.
    ''' </summary>
    Public SubIndex As Integer
    Public ErrorInfo As FFErrorInfo
    Public SmStandardResponse As FFSmStandardResponse
    Public CommInitPhase As CommInitType
    ''' <summary>
    ''' ReadXML reuses this cached stream for every read that carries byteArray data, and Clear does
    ''' not touch it. Once created, the same object keeps being handed out as CommData, so a caller
    ''' holding an earlier CommData reference sees its bytes replaced by the next such read.
    ''' </summary>
    Private qCommData As CRTByteStream

    Public Sub New()
      MyBase.New()

      ClearMyClassFields()
    End Sub

    ''' <summary>
    ''' Resets only the fields declared in this class; qCommData is left alone, so a cached stream
    ''' survives both construction-time and later clears.
    ''' </summary>
    Private Sub ClearMyClassFields()
      FmsCommunicationReference = String.Empty
      NodeId = 0
      PDTag = String.Empty
      VfdTag = String.Empty
      Selector = 0
      DeviceId = String.Empty
      Index = 0
      SubIndex = 0
      ErrorInfo.Clear()
      SmStandardResponse.Clear()
      CommInitPhase = CommInitType.citUndefinied
    End Sub

    Public Overrides Sub Clear()
      MyBase.Clear()
      ClearMyClassFields()
    End Sub

    Public Overrides Function CreateXML(ByVal aRTContext As CRTContext, _
                                        ByVal aSchemaType As RTCommSchemaType) As String
      Dim vRetVal = String.Empty

      Try

        With aRTContext.XmlHelpers
          ' SchemaCommType is set before the template is chosen, so it keeps the requested value
          ' even when the request is then rejected and an empty string is returned.
          SchemaCommType = aSchemaType
          ' find appropriate template
          Dim vIndex As Integer
          Dim vNewXMLString As String
          ' Example: stH1InitiateRequest with CommInitPhase citFmsInitiate loads the
          ' FFH1FmsInitiateRequest template. The same schema type with citUndefinied throws, and
          ' the method returns an empty string.
          Select Case aSchemaType
            Case RTCommSchemaType.stH1ConnectRequest
              vNewXMLString = .GetInstanceXMLForm("FFH1ConnectRequest", True, Nothing)
            Case RTCommSchemaType.stH1DisconnectRequest
              vNewXMLString = .GetInstanceXMLForm("FFH1DisconnectRequest", True, Nothing)
            Case RTCommSchemaType.stH1InitiateRequest
              If CommInitPhase = CommInitType.citSmIdentify Then
                vNewXMLString = .GetInstanceXMLForm("FFH1SmIdentifyRequest", True, Nothing)
              ElseIf CommInitPhase = CommInitType.citFmsInitiate Then
                vNewXMLString = .GetInstanceXMLForm("FFH1FmsInitiateRequest", True, Nothing)
              Else
                Throw New InvalidOperationException("Invalid CommInit create request " & _
                                        [Enum].GetName(CommInitPhase.GetType(), CommInitPhase) & ".")
              End If
            Case RTCommSchemaType.stH1ReadRequest
              vNewXMLString = .GetInstanceXMLForm("FFH1ReadRequest", True, Nothing)
            Case RTCommSchemaType.stH1WriteRequest
              vNewXMLString = .GetInstanceXMLForm("FFH1WriteRequest", True, Nothing)
            Case RTCommSchemaType.stH1Abort
              vNewXMLString = .GetInstanceXMLForm("FFH1Abort", True, Nothing)
            Case Else
              ' throw exception
              Throw New InvalidOperationException("Invalid create request " & _
                                      [Enum].GetName(aSchemaType.GetType(), aSchemaType) & ".")
          End Select
          ' The same full set of replacements runs whatever the template. Any placeholder the
          ' template holds is filled from the current field values, so values left over from an
          ' earlier use of the packet carry into the output unless Clear was called.
          .ReplaceXMLFormTag(vNewXMLString, "communicationReference", CommunicationReference, True)
          .ReplaceXMLFormTag(vNewXMLString, "fmsCommunicationReference", FmsCommunicationReference, True)
          .ProcessXMLFormTagAttribute(vNewXMLString, "fdt:systemTag", SystemTag)

          .ReplaceXMLFormTag(vNewXMLString, "nodeId", NodeId, True)
          .ReplaceXMLFormTag(vNewXMLString, "vfdTag", VfdTag, True)

          .ReplaceXMLFormTag(vNewXMLString, "selector", Selector, True)
          .ReplaceXMLFormTag(vNewXMLString, "devId", DeviceId, True)

          .ReplaceXMLFormTag(vNewXMLString, "index", Index, True)
          .ReplaceXMLFormTag(vNewXMLString, "pdTag", PDTag, True)

          ' With SubIndex 0, the subIndex element is taken out of the form instead of being
          ' written as 0. For example, Index 5 with SubIndex 0 yields a request carrying only the
          ' index, which ReadXML reads back as SubIndex 0.
          If SubIndex = 0 Then
            .ExtractXMLFormTaggedElement(vNewXMLString, "subIndex", vIndex)
          Else
            .ReplaceXMLFormTag(vNewXMLString, "subIndex", SubIndex, True)
          End If

          ' With no CommData, the byteArray element is removed the same way; otherwise the raw
          ' bytes are handed to the helper for writing.
          If (CommData Is Nothing) Then
            .ExtractXMLFormTaggedElement(vNewXMLString, "byteArray", vIndex)
          Else
            .ReplaceXMLFormTag(vNewXMLString, "byteArray", CommData.Bytes, True)
          End If

          vRetVal = vNewXMLString
        End With
      Catch ex As Exception
        ' Any exception, including the InvalidOperationException thrown above for an unsupported
        ' schema type or initiate phase, is logged with its message and turns the result into an
        ' empty string. Callers must therefore test for an empty result rather than catch.
        vRetVal = String.Empty
        aRTContext.LogErrorMessage(Me.GetType().FullName & ": " & _
                aRTContext.GetRuntimeDictionaryMessage("xml_create_error") & _
                Environment.NewLine & Environment.NewLine & ex.Message)
      End Try

      Return vRetVal
    End Function

    Public Overrides Function ReadXML(ByVal xmlString As String, _
                                      ByVal RTContext As CRTContext) As Boolean
      Dim vRetVal = False
      Try
        With RTContext.XmlHelpers
          ' create xml document
          Dim xmlDocument As XmlDocument
          ' A parse failure here throws into the final catch and makes the method return False.
          xmlDocument = .CreateDocFromXML(xmlString, False)
          ' Only these four members are reset before parsing. Index, NodeId, the tags, DeviceId and
          ' CommData keep their earlier values whenever the incoming element does not carry them.
          SchemaCommType = RTCommSchemaType.stNone
          ErrorInfo.Clear()
          SmStandardResponse.Clear()
          CommInitPhase = CommInitType.citUndefinied
          ' find all elements 
          Dim xmlElements As XmlNodeList = xmlDocument.DocumentElement.GetElementsByTagName("*")
          ' GetElementsByTagName("*") lists the root's descendants in document order, so item 0 is
          ' the root's first child element, and its unprefixed local name selects the branch. A
          ' root with no child elements returns False without logging anything.
          If xmlElements.Count > 0 Then
            Dim xmlElement As XmlNode = xmlDocument.DocumentElement.GetElementsByTagName("*").Item(0)
            Dim xmlNode As XmlNode = Nothing
            Select Case xmlElement.LocalName
              ' ReadFdtCommunicationErrorElement is inherited. Only when it reports success does
              ' the type become stH1CommError; otherwise the method returns False with
              ' SchemaCommType still stNone.
              Case "CommunicationError"
                ' FDT communication error
                If ReadFdtCommunicationErrorElement(RTContext, xmlElement) Then
                  SchemaCommType = RTCommSchemaType.stH1CommError
                  vRetVal = True
                End If
                Exit Try
              Case "SmStandardResponse"
                ' standard FF response to the SM service
                SchemaCommType = RTCommSchemaType.stH1StandardResponse
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                SmStandardResponse.ReadFromNode(RTContext.XmlHelpers, xmlElement)
                vRetVal = True
                Exit Try

              Case "FmsServiceError"
                ' standard FF response to the FMS service
                SchemaCommType = RTCommSchemaType.stH1StandardResponse
                ' FMS service errors put their reference into FmsCommunicationReference, not the
                ' inherited CommunicationReference.
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                ' read header header error information
                xmlNode = .SelectSingleNode(xmlElement, "CommonErrorType/ErrorInfo", False, Nothing)
                ' ErrorInfo is first looked for under CommonErrorType with the flag False, then
                ' under OdErrorType with the flag True. The node from whichever lookup is used
                ' goes straight to ReadFromNode.
                If (xmlNode Is Nothing) Then
                  xmlNode = .SelectSingleNode(xmlElement, "OdErrorType/ErrorInfo", True, Nothing)
                End If
                ErrorInfo.ReadFromNode(RTContext.XmlHelpers, xmlNode)
                vRetVal = True
                Exit Try
                
              Case "FmsInitiateError"
                ' standard FF response to the SM service
                SchemaCommType = RTCommSchemaType.stH1StandardResponse
                ' Unlike FmsServiceError, this element stores its reference in the inherited
                ' CommunicationReference and looks only under CommonErrorType.
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                ' read header header error information
                xmlNode = .SelectSingleNode(xmlElement, "CommonErrorType/ErrorInfo", True, Nothing)
                ErrorInfo.ReadFromNode(RTContext.XmlHelpers, xmlNode)
                vRetVal = True
                Exit Try

              Case "FmsReadResponse"
                ' function is used only for reading
                SchemaCommType = RTCommSchemaType.stH1ReadResponse
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                xmlNode = .SelectSingleNode(xmlElement, "fdt:CommunicationData", True, Nothing)
                ' The cached stream is reused rather than allocated on each read; the first read
                ' creates it and keeps it in qCommData for later ones.
                CommData = qCommData
                If (CommData Is Nothing) Then
                  CommData = New CRTByteStream()
                  qCommData = CommData
                End If
                ' The byteArray attribute holds hex text, which is decoded into bytes that replace
                ' the whole previous content of the stream.
                CommData.Bytes = CRTConvStr.HexStrToByteArray(.ReadAttribute("byteArray", xmlNode, vbNullString, True), False)
                vRetVal = True

              Case "FmsReadRequest"
                ' function is used only for reading
                SchemaCommType = RTCommSchemaType.stH1ReadRequest
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                ' reading index and subIndex
                xmlNode = .SelectSingleNode(xmlElement, "fms:AccessSpecificationVar/fftypes:Index", True, Nothing)
                ' CInt throws on index text that is not a number or is out of range, and the catch
                ' turns that into False. Fields already set in this branch, such as
                ' FmsCommunicationReference, keep their new values.
                Index = CInt(.ReadAttribute("fdt:index", xmlNode, vbNullString, True))
                xmlNode = .SelectSingleNode(xmlElement, "fftypes:SubIndex", False, Nothing)
                ' An absent SubIndex is 0, as CreateXML writes it.
                SubIndex = 0
                If Not (xmlNode Is Nothing) Then
                  SubIndex = CInt(.ReadAttribute("subIndex", xmlNode, vbNullString, True))
                End If
                vRetVal = True
                Exit Try

              Case "FmsStandardResponse"
                'standard FMS response to the SM service
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                Dim vResponseType As String
                vResponseType = .ReadAttribute("responseType", xmlElement, vbNullString, True)
                ' Only FmsWrite and FmsAbort are recognised. Any other responseType still returns
                ' True but leaves SchemaCommType at stNone, so callers must check the type and not
                ' just the result.
                If vResponseType = "FmsWrite" Then
                  SchemaCommType = RTCommSchemaType.stH1WriteResponse
                ElseIf vResponseType = "FmsAbort" Then
                  SchemaCommType = RTCommSchemaType.stH1Abort
                Else
                  SchemaCommType = RTCommSchemaType.stNone
                End If
                vRetVal = True

              Case "FmsWriteRequest"
                ' function is used only for reading
                SchemaCommType = RTCommSchemaType.stH1WriteRequest
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                ' reading index and subIndex
                xmlNode = .SelectSingleNode(xmlElement, "fms:AccessSpecificationVar/fftypes:Index", True, Nothing)
                Index = CInt(.ReadAttribute("fdt:index", xmlNode, vbNullString, True))
                xmlNode = .SelectSingleNode(xmlElement, "fftypes:SubIndex", False, Nothing)
                SubIndex = 0
                If Not (xmlNode Is Nothing) Then
                  SubIndex = CInt(.ReadAttribute("subIndex", xmlNode, vbNullString, True))
                End If
                ' read output values
                xmlNode = .SelectSingleNode(xmlElement, "fdt:CommunicationData", True, Nothing)
                ' Write requests carry both the address (Index, SubIndex) and the data, decoded as
                ' in FmsReadResponse into the same cached stream.
                CommData = qCommData
                If (CommData Is Nothing) Then
                  CommData = New CRTByteStream()
                  qCommData = CommData
                End If
                CommData.Bytes = CRTConvStr.HexStrToByteArray(.ReadAttribute("byteArray", xmlNode, vbNullString, True), False)
                vRetVal = True

              Case "ConnectResponse"
                SchemaCommType = RTCommSchemaType.stH1ConnectResponse
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                vRetVal = True

              Case "ConnectRequest"
                SchemaCommType = RTCommSchemaType.stH1ConnectRequest
                ' A connect request supplies only the system tag, read with the flag False;
                ' CommunicationReference keeps its earlier value.
                SystemTag = .ReadAttribute("fdt:systemTag", xmlElement, vbNullString, False)
                vRetVal = True

              Case "DisconnectResponse"
                SchemaCommType = RTCommSchemaType.stH1DisconnectResponse
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                vRetVal = True

              Case "DisconnectRequest"
                SchemaCommType = RTCommSchemaType.stH1DisconnectRequest
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                vRetVal = True
              Case "SmIdentifyResponse"
                SchemaCommType = RTCommSchemaType.stH1InitiateResponse
                CommInitPhase = CommInitType.citSmIdentify
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                ' read communication parameters
                xmlNode = .SelectSingleNode(xmlElement, "SmIdentifyResponseEntry", False, Nothing)
                ' The identify entry is optional; when it is missing, PDTag and DeviceId keep
                ' whatever they held before this read.
                If Not (xmlNode Is Nothing) Then
                  PDTag = .ReadAttribute("fdt:tag", xmlNode, vbNullString, True)
                  DeviceId = .ReadAttribute("fftypes:devID", xmlNode, vbNullString, True)
                End If
                vRetVal = True
              Case "SmIdentifyRequest"
                SchemaCommType = RTCommSchemaType.stH1InitiateRequest
                CommInitPhase = CommInitType.citSmIdentify
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                xmlNode = .SelectSingleNode(xmlElement, "fftypes:DataLinkAddress", True, Nothing)
                NodeId = CInt(.ReadAttribute("nodeId", xmlNode, vbNullString, True))
                Selector = CInt(.ReadAttribute("selector", xmlNode, vbNullString, True))
                vRetVal = True
                Exit Try

              Case "FmsInitiateResponse"
                SchemaCommType = RTCommSchemaType.stH1InitiateResponse
                CommInitPhase = CommInitType.citFmsInitiate
                ' The initiate response fills FmsCommunicationReference, whereas
                ' FmsInitiateRequest below fills the inherited CommunicationReference.
                FmsCommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                vRetVal = True

              Case "FmsInitiateRequest"
                SchemaCommType = RTCommSchemaType.stH1InitiateRequest
                CommInitPhase = CommInitType.citFmsInitiate
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                PDTag = .ReadAttribute("fdt:tag", xmlElement, vbNullString, True)
                ' get A DataLinkAddress and read it's parameters
                xmlNode = .SelectSingleNode(xmlElement, "fftypes:DataLinkAddress", True, Nothing)
                NodeId = CInt(.ReadAttribute("nodeId", xmlNode, vbNullString, True))
                Selector = CInt(.ReadAttribute("selector", xmlNode, vbNullString, True))
                'get The VFDItem / VFDlist and read it's parameters
                xmlNode = .SelectSingleNode(xmlElement, "fftypes:VfdTag", True, Nothing)
                VfdTag = .ReadAttribute("vfdTag", xmlNode, vbNullString, True)
                vRetVal = True

              Case "Abort"
                SchemaCommType = RTCommSchemaType.stH1Abort
                CommunicationReference = .ReadAttribute("fftypes:communicationReference", xmlElement, vbNullString, True)
                vRetVal = True

              Case Else
                ' An unknown element name is logged together with that name and gives False;
                ' SchemaCommType stays stNone from the reset above.
                RTContext.LogErrorMessage(Me.GetType().FullName & ": " & _
                         RTContext.GetRuntimeDictionaryMessage("xml_read_error") & _
                         Environment.NewLine & Environment.NewLine & xmlElement.LocalName)
                vRetVal = False
            End Select
          End If
        End With
      Catch ex As Exception
        ' Failures in parsing, in node lookups or in number conversions all end here with False.
        ' Each branch writes the fields directly as it goes, so a failed read can leave some
        ' fields updated and others untouched.
        vRetVal = False
        RTContext.LogErrorMessage(Me.GetType().FullName & ": " & _
                RTContext.GetRuntimeDictionaryMessage("xml_read_error") & _
                Environment.NewLine & Environment.NewLine & ex.Message)
      End Try

      Return vRetVal
    End Function

  End Class


End Namespace
