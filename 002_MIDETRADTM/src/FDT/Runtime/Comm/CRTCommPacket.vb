Option Strict On
Option Explicit On

Imports System.Xml

Namespace FDT.Runtime.Comm

    ''' <summary>
    ''' A request or response of the FDT communication, built into and read from XML.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public MustInherit Class CRTCommPacket

        ''' <summary>
        ''' Schema types of the FF H1 packets. The generic names of the run-time are aliases of
        ''' the FF H1 types: a read is the transaction, a write the invoke, the abort ends the
        ''' communication, and the FF standard response is the system management error.
        ''' </summary>
        Public Enum RTCommSchemaType
            stNone = 0
            stH1ConnectRequest
            stH1ConnectResponse
            stH1DisconnectRequest
            stH1DisconnectResponse
            stH1InitiateRequest
            stH1InitiateResponse
            stH1ReadRequest
            stH1ReadResponse
            stH1WriteRequest
            stH1WriteResponse
            stH1Abort
            stH1CommError
            stH1StandardResponse
            CONNECT_REQUEST = stH1ConnectRequest
            CONNECT_RESPONSE = stH1ConnectResponse
            DISCONNECT_REQUEST = stH1DisconnectRequest
            DISCONNECT_RESPONSE = stH1DisconnectResponse
            INIT_REQUEST = stH1InitiateRequest
            INIT_RESPONSE = stH1InitiateResponse
            TRANSACTION_REQUEST = stH1ReadRequest
            TRANSACTION_RESPONSE = stH1ReadResponse
            INVOKE_REQUEST = stH1WriteRequest
            INVOKE_RESPONSE = stH1WriteResponse
            COMM_TERMINATE = stH1Abort
            COMM_ERROR_INFO = stH1CommError
            SYS_MNG_ERROR = stH1StandardResponse
        End Enum

        ''' <summary>Communication errors of the channel; 0 is no error.</summary>
        Public Enum RTCommErrorCode
            ConnectionFailed = 1
            NotConnected = 2
            NoResponse = 3
            Aborted = 4
        End Enum

        ''' <summary>The channel's communication error of a CommunicationError response.</summary>
        Public Class RTFdtCommErrorInfo
            Public CommunicationError As RTCommErrorCode = CType(0, RTCommErrorCode)
            Public ErrorCode As New CRTByteStream()
            Public Description As String = String.Empty
        End Class

        Public SchemaCommType As RTCommSchemaType = RTCommSchemaType.stNone
        Public CommunicationReference As String = String.Empty
        Public SystemTag As String = String.Empty
        ''' <summary>Data of a read response or write request; Nothing where the packet has none.</summary>
        Public CommData As CRTByteStream = Nothing
        Public CommErrorInfo As New RTFdtCommErrorInfo()

        Public Overridable Sub Clear()
            SchemaCommType = RTCommSchemaType.stNone
            CommunicationReference = String.Empty
            SystemTag = String.Empty
            CommData = Nothing
            CommErrorInfo = New RTFdtCommErrorInfo()
        End Sub

        ''' <summary>Request XML of the schema type; "" and a logged error where it fails.</summary>
        Public MustOverride Function CreateXML(ByVal aRTContext As CRTContext, ByVal aSchemaType As RTCommSchemaType) As String

        ''' <summary>Reads a response (or request) XML into the packet.</summary>
        Public MustOverride Function ReadXML(ByVal xmlString As String, ByVal RTContext As CRTContext) As Boolean

        ''' <summary>
        ''' Reads a CommunicationError element (communicationError: a name or number of
        ''' RTCommErrorCode, errorCode: hex, description) into CommErrorInfo and logs it.
        ''' </summary>
        Protected Function ReadFdtCommunicationErrorElement(ByVal aRTContext As CRTContext, ByVal aNode As XmlNode) As Boolean
            With aRTContext.XmlHelpers
                CommErrorInfo = New RTFdtCommErrorInfo()
                CommErrorInfo.CommunicationError = CType([Enum].Parse(GetType(RTCommErrorCode), .ReadAttribute("communicationError", aNode, vbNullString, True), True), RTCommErrorCode)
                CommErrorInfo.ErrorCode.Bytes = CRTConvStr.HexStrToByteArray(.ReadAttribute("errorCode", aNode, vbNullString, False), False)
                CommErrorInfo.Description = CRTConvStr.NothingToEmptyString(.ReadAttribute("description", aNode, vbNullString, False))
            End With
            aRTContext.LogErrorMessage(String.Format(aRTContext.GetRuntimeDictionaryMessage("comm_communication_error"), _
                                       CommErrorInfo.CommunicationError, CommErrorInfo.Description))
            Return True
        End Function

    End Class

End Namespace
