' Drives FF H1 communication by turning requested schema types into request XML and checking
' response XML against the type the caller expects. A single request packet and a single response
' packet are reused for every exchange. The fields hold per-connection state: node id, tags,
' selector, device id and FMS communication reference. CONNECT_REQUEST loads these values from the
' data model, so it has to come before the other requests. Initialisation then runs in phases that
' CreateRequestXML picks from the state ReadResponseXML leaves behind: SM identify, then FMS
' initiate, then validation requests and custom validation commands. The connection-validated
' delegate is called once validation completes.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System
Imports System.Xml

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm

Namespace FDT.Comm_FF

    ''' <summary>Protokoll-Management. Die Anzahl der Anforderungs- und Antwort-Datenpakete hängt von der Wahl des Protokolls ab.</summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CCommFFH1Protocol
        Inherits CRTCommProtocol

        ''' <summary>
        ''' Values are combined as bit flags with And, Or and Not. irdDeviceID (1) is the only bit
        ''' defined here.
        ''' </summary>
        Public Enum FFH1ValidationData
            irdNoValidation = 0
            irdDeviceID = 1
        End Enum

        Protected m_FFH1CommReq As New CCommFFH1Packet
        Protected m_FFH1CommRsp As New CCommFFH1Packet
        ''' <summary>
        ''' By default the device id must be validated, so the SM identify phase is required before
        ''' validation can count as finished.
        ''' </summary>
        Protected m_DataForValidation As FFH1ValidationData = FFH1ValidationData.irdDeviceID
        ''' <summary>
        ''' Collects bits as ReadResponseXML confirms data, and is compared with m_DataForValidation
        ''' to decide the next init step.
        ''' </summary>
        Protected m_DataValidated As FFH1ValidationData
        Protected m_ValidType As FFH1ValidationData

        ''' <summary>
        ''' Stays empty until an FMS initiate response supplies it. While it is empty,
        ''' CreateRequestXML keeps choosing the FMS initiate phase.
        ''' </summary>
        Protected m_FmsCommunicationReference As String
        Protected m_NodeId As Int32
        Protected m_PDTag As String
        Protected m_VFDTag As String
        Protected m_Selector As Int32
        Protected m_DeviceId As String

        Public Sub New()
            ClearMyClassCommFields()
        End Sub

        ''' <summary>
        ''' Resets both packets and all per-connection state. m_DataForValidation is not touched, so
        ''' a value set through DataForValidation survives ClearComm.
        ''' </summary>
        Private Sub ClearMyClassCommFields()
            m_FFH1CommReq.Clear()
            m_FFH1CommRsp.Clear()
            m_DataValidated = FFH1ValidationData.irdNoValidation
            m_ValidType = FFH1ValidationData.irdNoValidation
            m_FmsCommunicationReference = String.Empty
            m_NodeId = 0
            m_PDTag = String.Empty
            m_VFDTag = String.Empty
            m_Selector = 0
            m_DeviceId = String.Empty
        End Sub

        ''' <summary>Initialized the request XML packet and stores application specified values.</summary>
        Protected Overridable Sub FillCommData()
            ' Every request starts from a cleared packet, so nothing from the previous request
            ' leaks into the next one except the values copied below. m_DeviceId is not copied
            ' into requests.
            m_FFH1CommReq.Clear()

            m_FFH1CommReq.SystemTag = m_SystemTag
            m_FFH1CommReq.CommunicationReference = m_CommunicationReference
            m_FFH1CommReq.FmsCommunicationReference = m_FmsCommunicationReference
            m_FFH1CommReq.NodeId = m_NodeId
            m_FFH1CommReq.PDTag = m_PDTag
            m_FFH1CommReq.VfdTag = m_VFDTag
            m_FFH1CommReq.Selector = m_Selector
        End Sub

        ''' <summary>Checks the init response and sets the device specific data m_DataValidated.</summary>
        Protected Overridable Function VerifyInitResponse(ByVal aResponse As CCommFFH1Packet) As Boolean
            ' Nothing is checked here, so any validation-phase response is accepted unless a
            ' subclass overrides this method.
            Try
            Catch Ex As Exception
            End Try

            Return True
        End Function

        ''' <summary>Points to a possible next phase of the init process.</summary>
        Protected Overridable Sub CreateInitRequest(ByVal aRequest As CCommFFH1Packet)
        End Sub

        ''' <summary>Offfers the possibility to add other data to validate.</summary>
        Public Property DataForValidation() As FFH1ValidationData
            Get
                Return (m_DataForValidation)
            End Get
            Set(ByVal Value As FFH1ValidationData)
                m_DataForValidation = Value
            End Set
        End Property

        ''' <summary>Data validated already.</summary>
        Public ReadOnly Property DataValidated() As FFH1ValidationData
            Get
                Return (m_DataValidated)
            End Get
        End Property

        ''' <summary>m_DeviceId.</summary>
        Public ReadOnly Property DeviceId() As String
            Get
                Return Me.m_DeviceId
            End Get
        End Property

        Public Overrides Sub ClearComm()
            ' Base state is cleared first, then this class's fields.
            MyBase.ClearComm()
            ClearMyClassCommFields()
        End Sub

        Public Overrides Function CreateRequestXML(ByVal aRTContext As CRTContext, ByVal aCst As CRTCommPacket.RTCommSchemaType, ByVal aCommand As IRTCommand) As String
            Dim sCreatedXml As String = ""
            Try
                Select Case aCst
                    Case CRTCommPacket.RTCommSchemaType.CONNECT_REQUEST
                        Dim dataModel As IRTDataModel = aRTContext.DataModel
                        ' Nothing from DeviceData converts to 0 for NodeId and Selector, and to an
                        ' empty string for the tags. With CFFDtmDataModel, PDTag arrives as the
                        ' model's NodeName value.
                        m_NodeId = CInt(dataModel.DeviceData(IRTDataModel.RTDeviceDataKey.NodeId))
                        m_VFDTag = CRTConvStr.NothingToEmptyString(CStr(dataModel.DeviceData(IRTDataModel.RTDeviceDataKey.VfdTag)))
                        m_Selector = CInt(dataModel.DeviceData(IRTDataModel.RTDeviceDataKey.Selector))
                        m_PDTag = CRTConvStr.NothingToEmptyString(CStr(dataModel.DeviceData(IRTDataModel.RTDeviceDataKey.PDTag)))
                        m_SystemTag = aRTContext.SystemTag
                        FillCommData()
                        sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                    Case CRTCommPacket.RTCommSchemaType.DISCONNECT_REQUEST
                        FillCommData()
                        sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                    Case CRTCommPacket.RTCommSchemaType.INIT_REQUEST

                        FillCommData()
                        ' The identify phase is chosen when the PD tag is empty or the device-id
                        ' bit is requested but not yet validated. Example: m_DataForValidation=1
                        ' and m_DataValidated=0 gives 1 And 1 And -1 = 1, so identify is chosen.
                        ' After the identify response sets m_DataValidated=1, the result is 1 And
                        ' 1 And -2 = 0, and the next branch is tried.
                        If Me.m_PDTag = "" Or Not ((Me.m_DataForValidation And FFH1ValidationData.irdDeviceID And Not Me.m_DataValidated) = 0) Then
                            m_FFH1CommReq.CommInitPhase = CCommFFH1Packet.CommInitType.citSmIdentify
                            sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                        ElseIf Me.m_FmsCommunicationReference = "" Then
                            m_FFH1CommReq.CommInitPhase = CCommFFH1Packet.CommInitType.citFmsInitiate
                            sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                        ElseIf ValidationNotFinished Then
                            ' This branch is reached only when m_DataForValidation has bits beyond
                            ' the device id, since identify already sets that bit. The step built
                            ' by CreateInitRequest goes out as a TRANSACTION_REQUEST.
                            If (m_DataForValidation And m_DataValidated) <> m_DataForValidation Then
                                CreateInitRequest(m_FFH1CommReq)
                                sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, CRTCommPacket.RTCommSchemaType.TRANSACTION_REQUEST)
                            Else
                                If m_nCurrentCustomCommand < m_CustomValidationCommands.Count Then
                                    ' next custom command in line
                                    Dim cmd As IRTCommand = m_CustomValidationCommands(m_nCurrentCustomCommand)
                                    ' The index is advanced before the request is built.
                                    ' ReadResponseXML therefore evaluates the response with the
                                    ' command at index minus one, and the index also moves on when
                                    ' BuildTransactionRequest fails and no XML is produced.
                                    m_nCurrentCustomCommand += 1
                                    If cmd.BuildTransactionRequest(aRTContext, m_FFH1CommReq, False) Then
                                        sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, CRTCommPacket.RTCommSchemaType.TRANSACTION_REQUEST)
                                    End If
                                End If
                            End If
                        End If
                    ' A missing command, or a False from BuildTransactionRequest, leaves the
                    ' result empty. The invoke flag tells the command which schema type is being
                    ' built.
                    Case CRTCommPacket.RTCommSchemaType.TRANSACTION_REQUEST, CRTCommPacket.RTCommSchemaType.INVOKE_REQUEST
                        If Not aCommand Is Nothing Then
                            FillCommData()
                            If aCommand.BuildTransactionRequest(aRTContext, m_FFH1CommReq, (aCst = CRTCommPacket.RTCommSchemaType.INVOKE_REQUEST)) Then
                                sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                            End If
                        End If
                    Case CRTCommPacket.RTCommSchemaType.COMM_TERMINATE
                        FillCommData()
                        sCreatedXml = m_FFH1CommReq.CreateXML(aRTContext, aCst)
                    ' Unsupported schema types throw. The handler below logs the error and returns
                    ' an empty string.
                    Case Else
                        Throw New System.InvalidOperationException("Invalid create request " & _
                                    System.Enum.GetName(aCst.GetType, aCst) & ".")
                End Select
            Catch ex As Exception
                ' Every failure in this method ends as an empty string, so callers must treat ""
                ' as "no request".
                sCreatedXml = ""
                aRTContext.LogErrorMessage(Me.GetType.FullName & ": Internal error creating XML request. " & ex.Message)
            End Try
            Return (sCreatedXml)
        End Function

        Public Overrides Function ReadResponseXML(ByVal aRTContext As CRTContext, ByVal aCstExpected As CRTCommPacket.RTCommSchemaType, ByVal aXml As String, ByVal aCommand As IRTCommand) As Boolean
            Dim bOK As Boolean = False
            Try
                ' When ReadXML fails, the method returns False here without logging anything.
                m_FFH1CommRsp.Clear()
                If (m_FFH1CommRsp.ReadXML(aXml, aRTContext)) Then
                    Select Case aCstExpected
                        Case CRTCommPacket.RTCommSchemaType.CONNECT_RESPONSE
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.CONNECT_RESPONSE)
                        Case CRTCommPacket.RTCommSchemaType.DISCONNECT_RESPONSE
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.DISCONNECT_RESPONSE)
                        Case CRTCommPacket.RTCommSchemaType.INIT_RESPONSE
                            ' Validation steps are sent as transaction requests, so their
                            ' transaction responses must also be accepted while INIT_RESPONSE is
                            ' expected.
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.INIT_RESPONSE Or _
                                   m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.TRANSACTION_RESPONSE)
                        Case CRTCommPacket.RTCommSchemaType.TRANSACTION_RESPONSE
                            ' A SYS_MNG_ERROR counts as a match only when it carries error info.
                            ' The command then gets to evaluate that error.
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.TRANSACTION_RESPONSE Or _
                                   (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.SYS_MNG_ERROR AndAlso Not m_FFH1CommRsp.ErrorInfo.IsEmpty))
                        Case CRTCommPacket.RTCommSchemaType.INVOKE_RESPONSE
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.INVOKE_RESPONSE Or _
                                   (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.SYS_MNG_ERROR AndAlso Not m_FFH1CommRsp.ErrorInfo.IsEmpty))
                        Case CRTCommPacket.RTCommSchemaType.COMM_TERMINATE
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.COMM_TERMINATE)
                        Case CRTCommPacket.RTCommSchemaType.COMM_ERROR_INFO
                            bOK = (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.COMM_ERROR_INFO)
                    End Select

                    If bOK Then

                        ' opposite communication/operation reference(s)
                        If aCstExpected = CRTCommPacket.RTCommSchemaType.CONNECT_RESPONSE Then
                            ' The connect response is the only place the communication reference
                            ' is taken from, and an empty reference fails the connect.
                            m_CommunicationReference = m_FFH1CommRsp.CommunicationReference
                            bOK = Not m_CommunicationReference = ""
                        Else
                            ' in other responses than the connect response the communication reference is optional (nevertheless if defined by the device it must fit to the master's communication reference
                            If m_FFH1CommRsp.CommunicationReference <> "" Then
                                ' In every other response the reference is optional, but when
                                ' present it must match the one stored at connect.
                                bOK = CRTContext.GuidStringsMatch(m_FFH1CommRsp.CommunicationReference, m_CommunicationReference)
                            End If
                        End If
                        ' The FMS reference is compared only when both sides are non-empty. Before
                        ' FMS initiate completes, any reference the device sends is accepted.
                        If m_FFH1CommRsp.FmsCommunicationReference <> "" Then
                            If m_FmsCommunicationReference <> "" Then
                                'fms comm reference in program storage
                                If Not CRTContext.GuidStringsMatch(m_FFH1CommRsp.FmsCommunicationReference, m_FmsCommunicationReference) Then
                                    bOK = False
                                End If
                            End If
                        End If
                        If bOK Then
                            'special protokolleigenschaften:
                            If aCstExpected = CRTCommPacket.RTCommSchemaType.INIT_RESPONSE Then

                                If (m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.INIT_RESPONSE) Then
                                    ' The phase is read from the request packet, so this response
                                    ' must be read right after the matching INIT_REQUEST.
                                    If (m_FFH1CommReq.CommInitPhase = CCommFFH1Packet.CommInitType.citSmIdentify) Then

                                        ' The device id and PD tag from the identify answer
                                        ' replace the data model's values. With the PD tag set and
                                        ' bit 1 recorded, the next INIT_REQUEST moves on to FMS
                                        ' initiate.
                                        m_DeviceId = m_FFH1CommRsp.DeviceId
                                        m_PDTag = m_FFH1CommRsp.PDTag
                                        m_DataValidated = m_DataValidated Or FFH1ValidationData.irdDeviceID
                                        If m_DeviceId = "" OrElse m_PDTag = "" Then
                                            bOK = False
                                        End If

                                    ElseIf (m_FFH1CommReq.CommInitPhase = CCommFFH1Packet.CommInitType.citFmsInitiate) Then

                                        m_FmsCommunicationReference = m_FFH1CommRsp.FmsCommunicationReference
                                        If m_FmsCommunicationReference = "" Then
                                            bOK = False
                                        End If

                                    End If
                                Else
                                    'might be an acknowledge message ...
                                    If (m_DataForValidation And m_DataValidated) <> m_DataForValidation Then
                                        bOK = VerifyInitResponse(m_FFH1CommRsp)
                                    ElseIf m_nCurrentCustomCommand > 0 AndAlso m_nCurrentCustomCommand <= m_CustomValidationCommands.Count Then
                                        Dim cmd As IRTCommand = m_CustomValidationCommands(m_nCurrentCustomCommand - 1)
                                        bOK = cmd.EvaluateTransactionResponse(aRTContext, m_FFH1CommRsp, False)
                                    Else
                                        bOK = False
                                    End If

                                    ' if Validation process finished, notify the communication controller object:
                                    If bOK AndAlso Not ValidationNotFinished Then
                                        ' Stays False when no delegate is registered. The response
                                        ' is rejected where the delegate sets bCancel.
                                        Dim bCancel As Boolean = False
                                        If Not m_ConnectionIsValidatedDelegate Is Nothing Then
                                            m_ConnectionIsValidatedDelegate(Me, bCancel)
                                        End If
                                        bOK = Not bCancel
                                    End If
                                End If
                            ElseIf (aCstExpected = CRTCommPacket.RTCommSchemaType.TRANSACTION_RESPONSE) Or _
                                   (aCstExpected = CRTCommPacket.RTCommSchemaType.INVOKE_RESPONSE) Then
                                ' Transaction and invoke responses need the originating command to
                                ' evaluate them, so without one they fail.
                                If Not aCommand Is Nothing Then
                                    bOK = aCommand.EvaluateTransactionResponse(aRTContext, m_FFH1CommRsp, aCstExpected = CRTCommPacket.RTCommSchemaType.INVOKE_RESPONSE)
                                Else
                                    bOK = False
                                End If
                            End If
                        End If
                    Else
                        ' When the response type does not match, any error or SM standard response
                        ' info it carries is logged.
                        If Not m_FFH1CommRsp.ErrorInfo.IsEmpty Then
                            m_FFH1CommRsp.ErrorInfo.LogErrorMessage(aRTContext)
                        End If
                        If Not m_FFH1CommRsp.SmStandardResponse.IsEmpty Then
                            m_FFH1CommRsp.SmStandardResponse.LogErrorMessage(aRTContext)
                        End If

                    End If
                End If
            Catch ex As Exception
                ' Parsing or evaluation exceptions become False with an error log and are not
                ' rethrown.
                bOK = False
                aRTContext.LogErrorMessage(Me.GetType.FullName & ": Internal error reading XML response. " & ex.Message)
            End Try
            Return (bOK)
        End Function

        Public Overrides ReadOnly Property ValidationNotFinished() As Boolean
            Get
                ' Always False unless m_bValidateDevice is set. Example: data bits 1 and 1, custom
                ' index 0 of 2 gives True; once the index reaches 2 it gives False.
                If m_bValidateDevice AndAlso ((m_DataForValidation And m_DataValidated) <> m_DataForValidation OrElse m_nCurrentCustomCommand < m_CustomValidationCommands.Count) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property CommError() As CRTCommPacket.RTCommErrorCode
            Get
                ' Reports an error code only when the last response was COMM_ERROR_INFO, otherwise
                ' 0.
                If m_FFH1CommRsp.SchemaCommType = CRTCommPacket.RTCommSchemaType.COMM_ERROR_INFO Then
                    Return (m_FFH1CommRsp.CommErrorInfo.CommunicationError)
                Else
                    Return (CType(0, CRTCommPacket.RTCommErrorCode))
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property CommErrorInfo() As CRTCommPacket.RTFdtCommErrorInfo
            Get
                ' Returns the info of the last response whatever its schema type was.
                Return (m_FFH1CommRsp.CommErrorInfo)
            End Get
        End Property

        Public Overrides ReadOnly Property ProtocolGUID() As String
            Get
                ' This is the same GUID that CFFProtocolFactory accepts as its bus category.
                Return "036D1691-387B-11D4-86E1-00E0987270B9"
            End Get
        End Property

    End Class

End Namespace
