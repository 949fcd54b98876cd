Option Explicit On
Option Strict On

Imports MIDETRA.DTM.Model.DataModel

Namespace Model.CommunicationModel
''' <summary>
''' Communication model of a protocol over the model database: creates its command tables and
''' command descriptions.
''' </summary>
Public MustInherit Class CTrovisCommunicationBase

  Protected m_ModelDatabase As CTrovisModelDatabase

  Protected Sub New(ByVal aDatabase As CTrovisModelDatabase, ByVal astrFileName As String, ByVal astrProtocol As String)
    m_ModelDatabase = aDatabase
  End Sub 'New

  Public ReadOnly Property ModelDatabase() As CTrovisModelDatabase
    Get
      Return m_ModelDatabase
    End Get
  End Property 'ModelDatabase

  Public MustOverride Function CreateCommandTable() As CCommandTable

  Public MustOverride Function CreateCommandDesc() As CCommandDesc

  Public MustOverride ReadOnly Property IsSupportReadWrite() As Boolean
End Class 'CTrovisCommunicationBase

''' <summary>
''' The device module of the model database: one command for each command table that its
''' _COMMANDS table names (column Name).
''' </summary>
Public Class CTrovisCommunicationModule

  Public Const COMMANDS_TABLE As String = "_COMMANDS"

  Private m_Commands As New CCommandList

  Public Shared Function Create(ByVal aCommunicationBase As CTrovisCommunicationBase) As CTrovisCommunicationModule
    Dim objModule As New CTrovisCommunicationModule
    For Each strTable As String In aCommunicationBase.ModelDatabase.GetColumn(COMMANDS_TABLE, "Name")
      Dim desc As CCommandDesc = aCommunicationBase.CreateCommandDesc()
      If desc.Open(strTable) Then objModule.m_Commands.Add(New CCommand(desc))
    Next
    Return objModule
  End Function 'Create

  Public ReadOnly Property Commands() As CCommandList
    Get
      Return m_Commands
    End Get
  End Property 'Commands
End Class 'CTrovisCommunicationModule
End Namespace
