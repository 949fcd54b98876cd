Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace DeviceDTM.Business

    ''' <summary>
    ''' A device command in a transaction: the protocol's command fills the request packet and
    ''' evaluates the response packet; the item values go to and come from the packet's bytes in
    ''' the order of the command's description, numbers high byte first.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public MustInherit Class CDtmCommand
        Implements IRTCommand

        ''' <summary>
        ''' The described command: item i of Desc.Items pairs with Value(i), and both stream helpers
        ''' walk them by that same index. Its Status receives any communication error.
        ''' </summary>
        Protected m_Command As CCommand
        Protected m_bDownload As Boolean
        Protected m_RtContext As CRTContext
        Protected m_CommError As CRTCommPacket.RTCommErrorCode = CType(0, CRTCommPacket.RTCommErrorCode)

        ''' <summary>
        ''' Keeps the command, the transfer direction and the context. The context gives the
        ''' dictionary texts and the error log that the stream helpers use.
        ''' </summary>
        Public Sub New(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList)
            m_Command = aCommand
            m_bDownload = bDownload
            m_RtContext = aRTContext
        End Sub

        ''' <summary>True where the command writes (downloads) its values, False where it reads them.</summary>
        Public ReadOnly Property Download() As Boolean
            Get
                Return m_bDownload
            End Get
        End Property

        ''' <summary>
        ''' The integer here is the RTCommErrorCode that SetCommunicationError passes on. The
        ''' derived class decides how that code becomes a status.
        ''' </summary>
        Protected MustOverride Function CreateCmdStatusFromErrorCode(ByVal aCommError As Integer) As CCommandStatus
        ''' <summary>
        ''' Reached through BuildTransactionRequest when the protocol builds the request. A derived
        ''' class can fill the packet with WriteCommandRequestsToStream.
        ''' </summary>
        Protected MustOverride Function BuildRequestPacket(ByVal aRequestObj As CRTCommPacket, ByVal aDownload As Boolean) As Boolean
        ''' <summary>
        ''' Reached through EvaluateTransactionResponse. A derived class can read the values back
        ''' with EvaluateCommandResponsesFromStream.
        ''' </summary>
        Protected MustOverride Function EvaluateResponsePacket(ByVal aResponseObj As CRTCommPacket, ByVal aDownload As Boolean) As Boolean
        ''' <summary>
        ''' TimeStamp items go only through this pair of methods. The derived class picks the coding
        ''' and the byte count, and the item's nSize is never checked for them.
        ''' </summary>
        Protected MustOverride Sub WriteDateToStream(ByVal aStream As CRTByteStream, ByVal aDate As Date)
        Protected MustOverride Function ReadDateFromStream(ByVal aStream As CRTByteStream) As Date

        ''' <summary>
        ''' The aRTContext argument is not passed on. Only the packet and the direction reach the
        ''' derived class, which works with the context stored at construction.
        ''' </summary>
        Public Function BuildTransactionRequest(ByVal aRTContext As CRTContext, ByVal aRequest As CRTCommPacket, ByVal abDownload As Boolean) As Boolean Implements IRTCommand.BuildTransactionRequest
            Return BuildRequestPacket(aRequest, abDownload)
        End Function

        Public Function EvaluateTransactionResponse(ByVal aRTContext As CRTContext, ByVal aResponse As CRTCommPacket, ByVal abDownload As Boolean) As Boolean Implements IRTCommand.EvaluateTransactionResponse
            Return EvaluateResponsePacket(aResponse, abDownload)
        End Function

        ''' <summary>The transaction failed in the channel: the command's status carries the communication error.</summary>
        Public Sub SetCommunicationError(ByVal aCommError As CRTCommPacket.RTCommErrorCode)
            m_Command.Status = CreateCmdStatusFromErrorCode(CInt(aCommError))
        End Sub

        Protected Function GetDictonaryText(ByVal astrKey As String) As String
            Return m_RtContext.GetRuntimeDictionaryMessage(astrKey)
        End Function

        Protected Function GetCommErrorText(ByVal aCommError As Integer) As String
            ' The dictionary text is the format, and {0} gets the error code as an enum. Its
            ' formatting gives the member name where the enum defines one, else the number.
            Return String.Format(GetDictonaryText("Comm.communication_error"), CType(aCommError, CRTCommPacket.RTCommErrorCode))
        End Function

        ''' <summary>
        ''' Writes the command's item values to aStream (a new one where Nothing). Where abStrict,
        ''' a value longer than its item is refused, else it is cut; shorter strings are padded.
        ''' </summary>
        Protected Function WriteCommandRequestsToStream(ByRef aStream As CRTByteStream, ByVal abDownload As Boolean, ByVal abStrict As Boolean) As Boolean
            ' ByRef, so a caller that passes Nothing gets the new stream back and can hand it to
            ' the packet.
            If aStream Is Nothing Then aStream = New CRTByteStream()
            For i As Integer = 0 To m_Command.Desc.Items.Count - 1
                Dim item As CCommandDesc.TItem = m_Command.Desc.Items(i)
                Dim value As Object = m_Command.Value(i)
                If item.eType = CCommandDataType.eDataType.TimeStamp Then
                    WriteDateToStream(aStream, CDate(value))
                    Continue For
                End If
                Dim bytes As Byte() = ValueToBytes(item.eType, value)
                ' An nSize of zero or less means no fixed length: the value's own bytes are
                ' written as they are.
                If item.nSize > 0 AndAlso bytes.Length <> item.nSize Then
                    ' Otherwise a longer value is cut to nSize. Example: with nSize 4, the
                    ' VisibleString "ABCDEF" becomes 41 42 43 44, and "AB" becomes 41 42 20 20.
                    If abStrict AndAlso bytes.Length > item.nSize Then
                        m_RtContext.LogErrorMessage(String.Format(GetDictonaryText("Comm.value_too_long"), item.strName, item.nSize))
                        Return False
                    End If
                    ' The fill bytes follow the value's bytes: spaces for VisibleString, which
                    ' BytesToValue trims again, and zero for every other type.
                    Dim fill As Byte = If(item.eType = CCommandDataType.eDataType.VisibleString, CByte(32), CByte(0))
                    Dim sized(item.nSize - 1) As Byte
                    For n As Integer = 0 To sized.Length - 1 : sized(n) = fill : Next
                    Array.Copy(bytes, sized, Math.Min(bytes.Length, item.nSize))
                    bytes = sized
                End If
                aStream.Write(bytes)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads the command's item values from aStream; a write's response carries none. Where
        ''' abStrict, bytes left over are refused.
        ''' </summary>
        Protected Function EvaluateCommandResponsesFromStream(ByVal aStream As CRTByteStream, ByVal abDownload As Boolean, ByVal abStrict As Boolean) As Boolean
            ' A download's response carries no item values, so the stream is not read at all.
            If abDownload Then Return True
            ' An upload whose response has no bytes fails before any value is changed.
            If aStream Is Nothing OrElse aStream.Size <= 0 Then Return False
            For i As Integer = 0 To m_Command.Desc.Items.Count - 1
                Dim item As CCommandDesc.TItem = m_Command.Desc.Items(i)
                If item.eType = CCommandDataType.eDataType.TimeStamp Then
                    m_Command.Value(i) = ReadDateFromStream(aStream)
                Else
                    ' An item with no fixed size takes every byte left, so only the last item can
                    ' be unsized. A sized read past the end throws from CRTByteStream.Read.
                    m_Command.Value(i) = BytesToValue(item.eType, aStream.Read(If(item.nSize > 0, item.nSize, aStream.Remaining)))
                End If
            Next
            ' In strict mode, bytes left over after the last item mean the response does not match
            ' the description.
            Return Not (abStrict AndAlso aStream.Remaining > 0)
        End Function

        ''' <summary>
        ''' Reverses the given array in place, from BitConverter's machine order to high byte first.
        ''' Example: CShort(258) gives 02 01 on a little-endian machine, and this returns 01 02.
        ''' </summary>
        Private Shared Function BigEndian(ByVal aBytes As Byte()) As Byte()
            If BitConverter.IsLittleEndian Then Array.Reverse(aBytes)
            Return aBytes
        End Function

        Private Shared Function ValueToBytes(ByVal aType As CCommandDataType.eDataType, ByVal aValue As Object) As Byte()
            Select Case aType
                Case CCommandDataType.eDataType.Boolean : Return New Byte() {CByte(If(CBool(aValue), 1, 0))}
                ' CSByte keeps the range -128..127, and the mask turns the sign into the byte.
                ' Example: -1 becomes &HFF.
                Case CCommandDataType.eDataType.Integer8 : Return New Byte() {CByte(CSByte(aValue) And &HFF)}
                Case CCommandDataType.eDataType.Unsigned8 : Return New Byte() {CByte(aValue)}
                Case CCommandDataType.eDataType.Integer16 : Return BigEndian(BitConverter.GetBytes(CShort(aValue)))
                Case CCommandDataType.eDataType.Unsigned16 : Return BigEndian(BitConverter.GetBytes(CUShort(aValue)))
                Case CCommandDataType.eDataType.Integer32 : Return BigEndian(BitConverter.GetBytes(CInt(aValue)))
                Case CCommandDataType.eDataType.Unsigned32 : Return BigEndian(BitConverter.GetBytes(CUInt(aValue)))
                Case CCommandDataType.eDataType.Float : Return BigEndian(BitConverter.GetBytes(CSng(aValue)))
                Case CCommandDataType.eDataType.Double : Return BigEndian(BitConverter.GetBytes(CDbl(aValue)))
                Case CCommandDataType.eDataType.VisibleString : Return System.Text.Encoding.ASCII.GetBytes(CStr(aValue))
                ' Any other type must already hold a Byte array; DirectCast throws for any other
                ' value.
                Case Else : Return DirectCast(aValue, Byte())
            End Select
        End Function

        Private Shared Function BytesToValue(ByVal aType As CCommandDataType.eDataType, ByVal aBytes As Byte()) As Object
            Select Case aType
                Case CCommandDataType.eDataType.Boolean : Return aBytes(0) <> 0
                ' Bytes above 127 map back to negatives. Example: 200 becomes 200 - 256 = -56.
                Case CCommandDataType.eDataType.Integer8 : Return CSByte(If(aBytes(0) > 127, CInt(aBytes(0)) - 256, CInt(aBytes(0))))
                Case CCommandDataType.eDataType.Unsigned8 : Return aBytes(0)
                Case CCommandDataType.eDataType.Integer16 : Return BitConverter.ToInt16(BigEndian(aBytes), 0)
                Case CCommandDataType.eDataType.Unsigned16 : Return BitConverter.ToUInt16(BigEndian(aBytes), 0)
                Case CCommandDataType.eDataType.Integer32 : Return BitConverter.ToInt32(BigEndian(aBytes), 0)
                Case CCommandDataType.eDataType.Unsigned32 : Return BitConverter.ToUInt32(BigEndian(aBytes), 0)
                Case CCommandDataType.eDataType.Float : Return BitConverter.ToSingle(BigEndian(aBytes), 0)
                Case CCommandDataType.eDataType.Double : Return BitConverter.ToDouble(BigEndian(aBytes), 0)
                ' Trailing spaces are trimmed to undo the space fill of the write. Example: "AB  "
                ' reads back as "AB".
                Case CCommandDataType.eDataType.VisibleString : Return System.Text.Encoding.ASCII.GetString(aBytes).TrimEnd(" "c)
                Case Else : Return aBytes
            End Select
        End Function

    End Class

End Namespace
