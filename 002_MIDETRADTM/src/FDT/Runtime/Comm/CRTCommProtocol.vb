Option Strict On
Option Explicit On

Namespace FDT.Runtime.Comm

    ''' <summary>
    ''' Protocol of a communication session: builds the request XML of each step and reads its
    ''' response XML, keeping the session's references and the state of the device validation.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public MustInherit Class CRTCommProtocol

        ''' <summary>
        ''' Told when the validation has finished; the last response is rejected where abCancel
        ''' is True afterwards.
        ''' </summary>
        Public Delegate Sub ConnectionIsValidatedDelegate(ByVal aProtocol As CRTCommProtocol, ByRef abCancel As Boolean)

        Protected m_SystemTag As String = String.Empty
        Protected m_CommunicationReference As String = String.Empty
        Protected m_bValidateDevice As Boolean = True
        Protected m_nCurrentCustomCommand As Integer = 0
        Protected m_CustomValidationCommands As New List(Of IRTCommand)
        Protected m_ConnectionIsValidatedDelegate As ConnectionIsValidatedDelegate = Nothing

        ''' <summary>Forgets the session's references and starts the validation again.</summary>
        Public Overridable Sub ClearComm()
            m_CommunicationReference = String.Empty
            m_nCurrentCustomCommand = 0
        End Sub

        ''' <summary>
        ''' Whether the device is validated on connecting, the commands sent for it after the
        ''' protocol's own steps, and who is told when it has finished.
        ''' </summary>
        Public Sub SetValidation(ByVal abValidateDevice As Boolean, ByVal aCustomCommands As IEnumerable(Of IRTCommand), _
                                 ByVal aValidatedDelegate As ConnectionIsValidatedDelegate)
            m_bValidateDevice = abValidateDevice
            m_CustomValidationCommands.Clear()
            If aCustomCommands IsNot Nothing Then m_CustomValidationCommands.AddRange(aCustomCommands)
            m_nCurrentCustomCommand = 0
            m_ConnectionIsValidatedDelegate = aValidatedDelegate
        End Sub

        Public MustOverride Function CreateRequestXML(ByVal aRTContext As CRTContext, ByVal aCst As CRTCommPacket.RTCommSchemaType, ByVal aCommand As IRTCommand) As String

        Public MustOverride Function ReadResponseXML(ByVal aRTContext As CRTContext, ByVal aCstExpected As CRTCommPacket.RTCommSchemaType, ByVal aXml As String, ByVal aCommand As IRTCommand) As Boolean

        Public MustOverride ReadOnly Property ValidationNotFinished() As Boolean

        Public MustOverride ReadOnly Property CommError() As CRTCommPacket.RTCommErrorCode

        Public MustOverride ReadOnly Property CommErrorInfo() As CRTCommPacket.RTFdtCommErrorInfo

        Public MustOverride ReadOnly Property ProtocolGUID() As String

    End Class

End Namespace
