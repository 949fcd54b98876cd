' Extends the command description with the FF data types. It appends their type mappings to the
' base type table and reports byte sizes for the date and time types. It also keeps the bit string
' and time types out of the elementary types recognised by the base class. Dates are recognised
' only by the exact FF_DATE name.
Option Strict On
Option Explicit On

Imports LANTAVIA.Libraries.EventLog
Imports MIDETRA.DTM.Model.DataModel

Namespace Model.CommunicationModel.FF
Public Class CFFCommandDesc : Inherits CTrovisCommandDesc

  ' FDT data type names
  Protected Const FF_DATE As String = "FF_DATE"
  Private Const FF_BIT_STRING As String = "FF_BIT_STRING"
  Private Const FF_TIME_PREFIX As String = "FF_TIME"
  Private Const FF_TIME_OF_DAY As String = "FF_TIME_OF_DAY"
  Private Const FF_TIME_DIFFERENCE As String = "FF_TIME_DIFFERENCE"
  Private Const FF_TIME_VALUE As String = "FF_TIME_VALUE"

  ''' <summary>
  ''' Fixed byte sizes looked up by exact type name in GetSizeOf; FF_DATE takes 7 bytes and
  ''' FF_TIME_VALUE takes 8.
  ''' </summary>
  Private Shared m_SizeOf As TSizeOfItem() = New TSizeOfItem() _
  {(New TSizeOfItem(FF_DATE, 7)), _
   (New TSizeOfItem(FF_TIME_OF_DAY, 6)), _
   (New TSizeOfItem(FF_TIME_DIFFERENCE, 6)), _
   (New TSizeOfItem(FF_TIME_VALUE, 8))}

  ''' <summary>
  ''' FF_DATE maps to a timestamp, while the bit string and the three time types are carried as
  ''' octet strings.
  ''' </summary>
  Private Shared m_SpecificTypeTable As CTrovisCommandDesc.TTypeTableItem() = New CTrovisCommandDesc.TTypeTableItem() _
  {(New CTrovisCommandDesc.TTypeTableItem(FF_BIT_STRING, CCommandDataType.eDataType.Octetstring)), _
   (New CTrovisCommandDesc.TTypeTableItem(FF_DATE, CCommandDataType.eDataType.TimeStamp)), _
   (New CTrovisCommandDesc.TTypeTableItem(FF_TIME_OF_DAY, CCommandDataType.eDataType.Octetstring)), _
   (New CTrovisCommandDesc.TTypeTableItem(FF_TIME_DIFFERENCE, CCommandDataType.eDataType.Octetstring)), _
   (New CTrovisCommandDesc.TTypeTableItem(FF_TIME_VALUE, CCommandDataType.eDataType.Octetstring))}

  ''' <summary>
  ''' Shared, lazily built union of the base table and m_SpecificTypeTable; it stays Nothing until
  ''' TypeTable is first read.
  ''' </summary>
  Private Shared m_TypeTable As CTrovisCommandDesc.TTypeTableItem() = Nothing


  Private Structure TSizeOfItem
    Public strName As String
    Public nSizeOf As Integer

    Public Sub New(ByVal astrName As String, ByVal anSizeOf As Integer)
      strName = astrName
      nSizeOf = anSizeOf
    End Sub 'New
  End Structure 'TSizeOfItem
#Region "Constructors/Destructor"
  Public Sub New(ByVal aDatabase As CTrovisDatabase)
    MyBase.New(aDatabase)
  End Sub 'New

  Public Sub New(ByVal aDatabase As CTrovisModelDatabase)
    MyBase.New(aDatabase.Database)
  End Sub 'New

  Public Sub New()
    MyBase.New()
  End Sub 'New

#End Region 'Constructors/Destructor

#Region "Public overridden"
  Protected Overrides Function IsDate(ByVal astrDataType As String) As Boolean
    Return astrDataType = FF_DATE
  End Function

  Protected Overrides Function IsElementary(ByVal astrDataType As String) As Boolean
    ' The FF_TIME prefix matches FF_TIME_OF_DAY, FF_TIME_DIFFERENCE and FF_TIME_VALUE alike, so
    ' none of them reaches the base check.
    If astrDataType.StartsWith(FF_BIT_STRING) OrElse astrDataType.StartsWith(FF_TIME_PREFIX) Then Return False
    Return MyBase.IsElementary(astrDataType)
  End Function

  ''' <summary>
  ''' Names are compared exactly; a name not in m_SizeOf, such as FF_BIT_STRING, is traced as an
  ''' error and gives -1.
  ''' </summary>
  Protected Overrides Function GetSizeOf(ByVal astrDataType As String) As Integer
    For i As Integer = 0 To m_SizeOf.Length - 1
      If m_SizeOf(i).strName = astrDataType Then Return m_SizeOf(i).nSizeOf
    Next i

    CTraceLog.TraceError("Invalid data type {0}", astrDataType)
    Return -1
  End Function

  Public Overrides Function GetCommandTable() As CTrovisCommandTable
    Return New CFFCommandTable(m_Database)
  End Function 'GetCommandTable

  Protected Overrides ReadOnly Property TypeTable() As CTrovisCommandDesc.TTypeTableItem()
    Get
      ' Built once and shared by all instances: with a base table of 10 entries the array gets 15,
      ' with base entries at 0 to 9 and FF entries at 10 to 14.
      If m_TypeTable Is Nothing Then
        Dim baseTable As CTrovisCommandDesc.TTypeTableItem() = MyBase.TypeTable
        ReDim m_TypeTable(baseTable.Length + m_SpecificTypeTable.Length - 1)
        baseTable.CopyTo(m_TypeTable, 0)
        m_SpecificTypeTable.CopyTo(m_TypeTable, baseTable.Length)
      End If
      Return m_TypeTable
    End Get
  End Property 'TypeTable
#End Region
End Class 'CFFCommandDesc
End Namespace
