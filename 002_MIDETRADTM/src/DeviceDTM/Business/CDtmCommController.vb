Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Global.Tracing

Namespace DeviceDTM.Business

    ''' <summary>
    ''' The DTM's communication controller: runs a session of the protocol over the channel that
    ''' the frame hands over, sending each request XML and reading back its response XML.
    ''' Each request and response XML is traced (Info) to the context's tracer, errors are logged to
    ''' it, and a command's result is in its CCommand.Status and values.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CDtmCommController

        Private m_RTContext As CRTContext
        Private m_Protocol As CRTCommProtocol
        Private m_Channel As IRTCommChannel

        Public Sub New(ByVal aRTContext As CRTContext, ByVal aProtocol As CRTCommProtocol, ByVal aChannel As IRTCommChannel)
            m_RTContext = aRTContext
            m_Protocol = aProtocol
            m_Channel = aChannel
        End Sub

        ''' <summary>
        ''' Connects and runs the init steps (SM identify, FMS initiate, then aValidationCommands)
        ''' until the protocol has no more; False, after disconnecting, where a step fails or the
        ''' validation has not finished.
        ''' </summary>
        Public Function Connect(Optional ByVal aValidationCommands As IEnumerable(Of IRTCommand) = Nothing) As Boolean
            m_Protocol.ClearComm()
            m_Protocol.SetValidation(True, aValidationCommands, AddressOf OnConnectionValidated)
            If Not Exchange(CRTCommPacket.RTCommSchemaType.CONNECT_REQUEST, CRTCommPacket.RTCommSchemaType.CONNECT_RESPONSE, Nothing) Then Return False
            Do
                Dim strRequest As String = m_Protocol.CreateRequestXML(m_RTContext, CRTCommPacket.RTCommSchemaType.INIT_REQUEST, Nothing)
                If strRequest = "" Then Exit Do
                If Not Send(strRequest, CRTCommPacket.RTCommSchemaType.INIT_RESPONSE, Nothing) Then
                    Disconnect()
                    Return False
                End If
            Loop
            If m_Protocol.ValidationNotFinished Then
                Disconnect()
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Reads (uploads) or, where the command downloads, writes its object; a communication
        ''' error of the channel goes to the command's status.
        ''' </summary>
        Public Function Transact(ByVal aCommand As CDtmCommand) As Boolean
            If aCommand.Download Then
                Return Exchange(CRTCommPacket.RTCommSchemaType.INVOKE_REQUEST, CRTCommPacket.RTCommSchemaType.INVOKE_RESPONSE, aCommand)
            End If
            Return Exchange(CRTCommPacket.RTCommSchemaType.TRANSACTION_REQUEST, CRTCommPacket.RTCommSchemaType.TRANSACTION_RESPONSE, aCommand)
        End Function

        Public Function Disconnect() As Boolean
            Return Exchange(CRTCommPacket.RTCommSchemaType.DISCONNECT_REQUEST, CRTCommPacket.RTCommSchemaType.DISCONNECT_RESPONSE, Nothing)
        End Function

        Private Function Exchange(ByVal aRequest As CRTCommPacket.RTCommSchemaType, ByVal aResponse As CRTCommPacket.RTCommSchemaType, ByVal aCommand As IRTCommand) As Boolean
            Dim strRequest As String = m_Protocol.CreateRequestXML(m_RTContext, aRequest, aCommand)
            If strRequest = "" Then Return False
            Return Send(strRequest, aResponse, aCommand)
        End Function

        Private Function Send(ByVal astrRequest As String, ByVal aResponse As CRTCommPacket.RTCommSchemaType, ByVal aCommand As IRTCommand) As Boolean
            m_RTContext.Tracer.ReportMessage("Request: " & astrRequest, ITracer.RTSeverity.Info)
            Dim strResponse As String = m_Channel.Transact(astrRequest)
            m_RTContext.Tracer.ReportMessage("Response: " & strResponse, ITracer.RTSeverity.Info)
            If m_Protocol.ReadResponseXML(m_RTContext, aResponse, strResponse, aCommand) Then Return True
            Dim command As CDtmCommand = TryCast(aCommand, CDtmCommand)
            If command IsNot Nothing AndAlso m_Protocol.CommError <> 0 Then command.SetCommunicationError(m_Protocol.CommError)
            Return False
        End Function

        Private Sub OnConnectionValidated(ByVal aProtocol As CRTCommProtocol, ByRef abCancel As Boolean)
            m_RTContext.Tracer.ReportMessage("Connection validated.", ITracer.RTSeverity.Info)
        End Sub

    End Class

End Namespace
