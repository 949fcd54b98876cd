' Command status for FF H1 traffic, built either from a link-level communication error with its
' text and raw error bytes, or from the FF error class and code of a device response.
Option Explicit On
Option Strict On

Namespace Model.CommunicationModel.FF
Public Class CFFCmdStatus : Inherits CCommandStatus

  Private m_AdditionalDescription As String = String.Empty

  Public Sub New(ByVal aCommError As Integer, ByVal aCommErrorText As String, ByVal aErrorCode() As Byte)
    MyBase.New(False)
    Try
      m_CommunicationError = aCommError
      m_CommunicationErrorText = aCommErrorText
      m_ProtocolError = aErrorCode
    Catch ex As Exception
    End Try
  End Sub 'New

  Public Sub New(ByVal aFFH1ErrorClass As Short, ByVal aFFH1ErrorCode As Short, ByVal aHasResponseData As Boolean, ByVal aAdditionalDescription As String)
    MyBase.New(aHasResponseData)
    ' Only the low byte of each value is kept, so class 3 and code 258 become the response codes
    ' {3, 2}.
    m_RespCodes = New Byte() {CByte(aFFH1ErrorClass And &HFF), CByte(aFFH1ErrorCode And &HFF)}
    m_AdditionalDescription = aAdditionalDescription
  End Sub 'New

  ''' <summary>
  ''' Two zero bytes are the default response code, matching the two-byte layout built from class
  ''' and code.
  ''' </summary>
  Protected Overrides ReadOnly Property DefaultRespCode() As Byte()
    Get
      Return New Byte() {0, 0}
    End Get
  End Property 'DefaultRespCode

  Public Overrides ReadOnly Property AdditionalDescription() As String
    Get
      Return m_AdditionalDescription
    End Get
  End Property 'AdditionalDescription
End Class 'CFFCmdStatus
End Namespace
