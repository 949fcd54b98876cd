Option Strict On
Option Explicit On

Imports LANTAVIA.Libraries.EventLog

Namespace Model.CommunicationModel
''' <summary>
''' Command description read from a command table of the model database: one row an item, its
''' Name and DataType columns giving the item's name and type name.
''' </summary>
Public MustInherit Class CTrovisCommandDesc : Inherits CCommandDesc

  Private Const NAME_COLUMN As String = "Name"
  Private Const DATATYPE_COLUMN As String = "DataType"

  Public Structure TTypeTableItem
    Public strName As String
    Public eType As CCommandDataType.eDataType

    Public Sub New(ByVal astrName As String, ByVal aeType As CCommandDataType.eDataType)
      strName = astrName
      eType = aeType
    End Sub 'New
  End Structure 'TTypeTableItem

  ''' <summary>
  ''' The elementary type names.
  ''' </summary>
  Private Shared m_ElementaryTypeTable As TTypeTableItem() = New TTypeTableItem() _
  {(New TTypeTableItem("BOOLEAN", CCommandDataType.eDataType.Boolean)), _
   (New TTypeTableItem("INTEGER8", CCommandDataType.eDataType.Integer8)), _
   (New TTypeTableItem("INTEGER16", CCommandDataType.eDataType.Integer16)), _
   (New TTypeTableItem("INTEGER32", CCommandDataType.eDataType.Integer32)), _
   (New TTypeTableItem("UNSIGNED8", CCommandDataType.eDataType.Unsigned8)), _
   (New TTypeTableItem("UNSIGNED16", CCommandDataType.eDataType.Unsigned16)), _
   (New TTypeTableItem("UNSIGNED32", CCommandDataType.eDataType.Unsigned32)), _
   (New TTypeTableItem("FLOAT", CCommandDataType.eDataType.Float)), _
   (New TTypeTableItem("DOUBLE", CCommandDataType.eDataType.Double)), _
   (New TTypeTableItem("VISIBLE_STRING", CCommandDataType.eDataType.VisibleString)), _
   (New TTypeTableItem("OCTET_STRING", CCommandDataType.eDataType.Octetstring))}

  Protected m_Database As CTrovisDatabase = Nothing

  Public Sub New(ByVal aDatabase As CTrovisDatabase)
    m_Database = aDatabase
  End Sub 'New

  Public Sub New()
  End Sub 'New

  ''' <summary>
  ''' Type names and their data types.
  ''' </summary>
  Protected Overridable ReadOnly Property TypeTable() As TTypeTableItem()
    Get
      Return m_ElementaryTypeTable
    End Get
  End Property 'TypeTable

  Protected Overridable Function IsDate(ByVal astrDataType As String) As Boolean
    Return False
  End Function 'IsDate

  ''' <summary>
  ''' Elementary types take their size from their data type.
  ''' </summary>
  Protected Overridable Function IsElementary(ByVal astrDataType As String) As Boolean
    For Each item As TTypeTableItem In m_ElementaryTypeTable
      If item.strName = astrDataType Then Return True
    Next
    Return False
  End Function 'IsElementary

  ''' <summary>
  ''' Bytes of a type that is not elementary; -1 where unknown.
  ''' </summary>
  Protected Overridable Function GetSizeOf(ByVal astrDataType As String) As Integer
    Return -1
  End Function 'GetSizeOf

  Public MustOverride Function GetCommandTable() As CTrovisCommandTable

  Public Overrides Function Open(ByVal astrTableName As String) As Boolean
    Dim table As CTrovisCommandTable = GetCommandTable().Open(astrTableName)
    If table Is Nothing Then Return False
    m_strName = astrTableName
    m_Address = table.Address
    m_Items.Clear()
    For nRow As Integer = 0 To table.Table.RowCount - 1
      Dim strType As String = table.Table.GetItemString(nRow, DATATYPE_COLUMN)
      Dim nType As Integer = Array.FindIndex(TypeTable, Function(aItem As TTypeTableItem) aItem.strName = strType)
      If nType < 0 Then
        CTraceLog.TraceError("Invalid data type {0}", strType)
        Return False
      End If
      Dim item As New TItem(table.Table.GetItemString(nRow, NAME_COLUMN), TypeTable(nType).eType, 0)
      If IsElementary(strType) Then
        item.nSize = CCommandDataType.GetSize(item.eType)
      Else
        item.nSize = GetSizeOf(strType)
      End If
      If IsDate(strType) Then item.eType = CCommandDataType.eDataType.TimeStamp
      m_Items.Add(item)
    Next
    Return m_Address.IsValid
  End Function 'Open
End Class 'CTrovisCommandDesc

''' <summary>
''' A command table of the model database; its address is given by the protocol's table.
''' </summary>
Public MustInherit Class CTrovisCommandTable : Inherits CCommandTable

  Protected m_Database As CTrovisDatabase
  Protected m_CommandsTable As CTrovisTable = Nothing

  Public Sub New(ByVal aDatabase As CTrovisDatabase)
    m_Database = aDatabase
  End Sub 'New

  Public Sub New(ByVal aDatabase As CTrovisDatabase, ByVal aTable As CTrovisTable)
    m_Database = aDatabase
    m_CommandsTable = aTable
  End Sub 'New

  ''' <summary>
  ''' The protocol's command table over aTable.
  ''' </summary>
  Protected MustOverride Function Create(ByVal aDatabase As CTrovisDatabase, ByVal aTable As CTrovisTable) As CTrovisCommandTable

  ''' <summary>
  ''' The command table astrTableName of the database; Nothing where it has none.
  ''' </summary>
  Public Function Open(ByVal astrTableName As String) As CTrovisCommandTable
    Dim table As New CTrovisTable()
    If Not table.TryOpen(m_Database, astrTableName) Then Return Nothing
    Return Create(m_Database, table)
  End Function 'Open

  Public ReadOnly Property Table() As CTrovisTable
    Get
      Return m_CommandsTable
    End Get
  End Property 'Table
End Class 'CTrovisCommandTable
End Namespace
