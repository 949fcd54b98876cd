' Adapts the generic DTM command to FF H1 packets. The request builder stamps the packet with the
' command's parameter index and, for downloads only, writes the command's request data into the
' packet body. The response evaluator turns the packet's error fields into a CFFCmdStatus on the
' command. When the link reported no communication error, it also parses the packet body back into
' the command. Both methods reject packets of any other type, log the problem and return False,
' and dates on the byte stream use one coding in both directions.
Option Explicit On
Option Strict On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.CommunicationModel.FF
Imports MIDETRA.DTM.FDT.Comm_FF

Namespace DeviceDTM.Business
''' Application of the FDT channel abstraction layer in DTM.
''' This class encapsulates reading and writing of FDT objects to and from databases.
''' IDtmCommand shall no longer be referenced at note level, but only CDtmCommand.
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CFFDtmCommand : Inherits CDtmCommand

#Region "Constructor/Destructor"
  Public Sub New(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList)
    MyBase.New(aCommand, bDownload, aRTContext, aSuspendedCommandList)
  End Sub 'New

#End Region 'Constructor/Destructor

  ''' <summary>
  ''' Builds a status for a communication error known only by its code, so no protocol error bytes
  ''' are attached.
  ''' </summary>
  Protected Overrides Function CreateCmdStatusFromErrorCode(ByVal aCommError As Integer) As Model.CommunicationModel.CCommandStatus
    Return New CFFCmdStatus(aCommError, GetCommErrorText(aCommError), Nothing)
  End Function 'CreateCmdStatusFromErrorCode

  Protected Overrides Function BuildRequestPacket(ByVal aRequestObj As CRTCommPacket, ByVal aDownload As Boolean) As Boolean
    ' Only FF H1 packets carry an index; any other packet type is logged as unsupported and the
    ' build fails without touching the packet.
    If Not TypeOf aRequestObj Is CCommFFH1Packet Then
      m_RtContext.LogErrorMessage(GetDictonaryText("Comm.protocol_not_supported_comm_model"))
      Return False
    End If
    Dim ffH1Packet As CCommFFH1Packet = DirectCast(aRequestObj, CCommFFH1Packet)
    Dim ffH1Address As MIDETRA.DTM.Model.CommunicationModel.FF.CFFAddress = DirectCast(Me.m_Command.Address, MIDETRA.DTM.Model.CommunicationModel.FF.CFFAddress)
    Try
      ffH1Packet.Index = ffH1Address.Index
      ' Uploads send only the index; on download the command's request values are written into the
      ' packet body, and a failed write makes the whole build fail.
      If aDownload AndAlso Not WriteCommandRequestsToStream(ffH1Packet.CommData, aDownload, True) Then Return False
      Return True
    Catch ex As Exception
      ' The log message includes the packet index, which has already been set if the failure
      ' happened while writing the body.
      m_RtContext.LogErrorMessage(String.Format(GetDictonaryText("Comm.ffh1_build_request_failed"), ffH1Packet.Index))
      m_RtContext.Tracer.ReportException(ex)
      Return False
    End Try
  End Function 'BuildRequestPacket

  Protected Overrides Function EvaluateResponsePacket(ByVal aResponseObj As CRTCommPacket, ByVal aDownload As Boolean) As Boolean
    If Not TypeOf aResponseObj Is CCommFFH1Packet Then
      m_RtContext.LogErrorMessage(GetDictonaryText("Comm.protocol_not_supported_comm_model"))
      Return False
    End If
    Dim ffH1Packet As CCommFFH1Packet = DirectCast(aResponseObj, CCommFFH1Packet)
    Dim ffH1Address As MIDETRA.DTM.Model.CommunicationModel.FF.CFFAddress = DirectCast(Me.m_Command.Address, MIDETRA.DTM.Model.CommunicationModel.FF.CFFAddress)
    Try
      ' A zero communication error means the device answered, so the status reflects the FF error
      ' class and code and the body is parsed; otherwise the link error is kept in m_CommError and
      ' the status carries it with its text and raw error bytes.
      If ffH1Packet.CommErrorInfo.CommunicationError = 0 Then ' no communication error
        ' Response data counts as present only when the body exists and has a positive size; a
        ' body of size 0 gives False.
        Dim bHasResponseData As Boolean = Not (ffH1Packet.CommData Is Nothing OrElse ffH1Packet.CommData.Size <= 0)
        Me.m_Command.Status = New Model.CommunicationModel.FF.CFFCmdStatus(ffH1Packet.ErrorInfo.ErrorClass, ffH1Packet.ErrorInfo.ErrorCode, bHasResponseData, ffH1Packet.ErrorInfo.AdditionalDescription)
        If Not EvaluateCommandResponsesFromStream(ffH1Packet.CommData, aDownload, False) Then Return False
      Else
        m_CommError = ffH1Packet.CommErrorInfo.CommunicationError
        Me.m_Command.Status = New Model.CommunicationModel.FF.CFFCmdStatus(CInt(m_CommError), GetCommErrorText(CInt(m_CommError)), ffH1Packet.CommErrorInfo.ErrorCode.Bytes)
      End If
      ' A communication error still returns True, because the failure is reported through the
      ' command status, not through the return value.
      Return True
    Catch ex As Exception
      m_RtContext.LogErrorMessage(String.Format(GetDictonaryText("Comm.ffh1_eval_response_failed"), ffH1Packet.Index))
      m_RtContext.Tracer.ReportException(ex)
      Return False
    End Try
  End Function 'EvaluateResponsePacket

  ''' <summary>
  ''' Writing and reading both use the DateDLL coding, so dates round-trip through one coding.
  ''' </summary>
  Protected Overrides Sub WriteDateToStream(ByVal aStream As CRTByteStream, ByVal aDate As Date)
    aStream.WriteDate(aDate, CRTByteStream.RTByteStreamDateCoding.DateDLL)
  End Sub 'WriteDateToStream

  Protected Overrides Function ReadDateFromStream(ByVal aStream As CRTByteStream) As Date
    Return aStream.ReadDate(CRTByteStream.RTByteStreamDateCoding.DateDLL)
  End Function 'ReadDateFromStream

End Class 'CFFDtmCommand
End Namespace
