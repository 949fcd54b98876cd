' Command table for FF commands whose address is the parameter index stored in the Index column.
Option Explicit On
Option Strict On

Imports LANTAVIA.Libraries.VirtDatabase
Imports MIDETRA.DTM.Model.DataModel

Namespace Model.CommunicationModel.FF
Public Class CFFCommandTable : Inherits CTrovisCommandTable

  Private Const INDEX As String = "Index"

  Protected Sub New(ByVal aDatabase As CTrovisDatabase, ByVal aTable As CTrovisTable)
    MyBase.New(aDatabase, aTable)
  End Sub 'New

  Public Sub New(ByVal aDatabase As CTrovisDatabase)
    MyBase.New(aDatabase)
  End Sub 'New

  Public Sub New(ByVal aDatabase As CTrovisModelDatabase)
    MyBase.New(aDatabase.Database)
  End Sub 'New

  ''' <summary>
  ''' Override that yields CFFCommandTable instances for a given table, so tables made through it
  ''' keep the FF Address behaviour.
  ''' </summary>
  Protected Overrides Function Create(ByVal aDatabase As CTrovisDatabase, ByVal aTable As CTrovisTable) As CTrovisCommandTable
    Return New CFFCommandTable(aDatabase, aTable)
  End Function 'Create

  Public Overrides ReadOnly Property Address() As CCommandAddress
    Get
      ' Reads row 0 only and builds a new CFFAddress on each access; an unparsable value gives an
      ' address whose IsValid is False.
      Return New CFFAddress(m_CommandsTable.GetItemString(0, INDEX))
    End Get
  End Property 'Address
End Class 'CFFCommandTable
End Namespace
