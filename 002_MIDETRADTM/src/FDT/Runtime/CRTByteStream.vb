Option Strict On
Option Explicit On

Namespace FDT.Runtime

    ''' <summary>
    ''' Bytes of a communication packet, written and read in order.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CRTByteStream

        ''' <summary>
        ''' DateDLL: the seven octets of an FF date: milliseconds of the minute (two octets, high
        ''' first), minute, hour, day of week (bits 7-5, Monday 1) with day of month (bits 4-0),
        ''' month, and the year of the century (0..99 in bits 6-0), read back into 1950..2049.
        ''' </summary>
        Public Enum RTByteStreamDateCoding
            DateDLL = 0
        End Enum

        Private m_Bytes As New List(Of Byte)
        Private m_nReadPos As Integer = 0

        ''' <summary>All bytes; setting them starts reading at the first.</summary>
        Public Property Bytes() As Byte()
            Get
                Return m_Bytes.ToArray()
            End Get
            Set(ByVal Value As Byte())
                m_Bytes = New List(Of Byte)(If(Value, New Byte() {}))
                m_nReadPos = 0
            End Set
        End Property

        Public ReadOnly Property Size() As Integer
            Get
                Return m_Bytes.Count
            End Get
        End Property

        ''' <summary>Bytes not yet read.</summary>
        Public ReadOnly Property Remaining() As Integer
            Get
                Return m_Bytes.Count - m_nReadPos
            End Get
        End Property

        Public Sub Write(ByVal aBytes As Byte())
            m_Bytes.AddRange(aBytes)
        End Sub

        ''' <summary>The next anCount bytes; reading past the end throws.</summary>
        Public Function Read(ByVal anCount As Integer) As Byte()
            If anCount > Remaining Then Throw New InvalidOperationException(String.Format("{0} bytes to read, {1} left.", anCount, Remaining))
            Dim bytes As Byte() = m_Bytes.GetRange(m_nReadPos, anCount).ToArray()
            m_nReadPos += anCount
            Return bytes
        End Function

        Public Sub WriteDate(ByVal aDate As Date, ByVal aCoding As RTByteStreamDateCoding)
            Dim nMilliseconds As Integer = aDate.Second * 1000 + aDate.Millisecond
            Dim nDayOfWeek As Integer = If(aDate.DayOfWeek = DayOfWeek.Sunday, 7, CInt(aDate.DayOfWeek))
            Write(New Byte() {CByte(nMilliseconds >> 8), CByte(nMilliseconds And &HFF), CByte(aDate.Minute), CByte(aDate.Hour), _
                              CByte((nDayOfWeek << 5) Or aDate.Day), CByte(aDate.Month), CByte(aDate.Year Mod 100)})
        End Sub

        Public Function ReadDate(ByVal aCoding As RTByteStreamDateCoding) As Date
            Dim b As Byte() = Read(7)
            Dim nMilliseconds As Integer = (CInt(b(0)) << 8) Or b(1)
            Dim nYear As Integer = b(6) And &H7F
            Return New Date(If(nYear < 50, 2000, 1900) + nYear, b(5) And &H3F, b(4) And &H1F, b(3) And &H1F, b(2) And &H3F, _
                            nMilliseconds \ 1000, nMilliseconds Mod 1000)
        End Function

    End Class

End Namespace
