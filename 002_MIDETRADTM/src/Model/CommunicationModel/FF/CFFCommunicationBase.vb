' FF variant of the communication base, obtained through the shared Create because the constructor
' is protected. It hands out FF command tables and command descriptions built over the same model
' database. It always reports read and write support.
Option Explicit On
Option Strict On

Imports LANTAVIA.Libraries.VirtDatabase
Imports LANTAVIA.Libraries.ProcessModel
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace Model.CommunicationModel.FF
Public Class CFFCommunicationBase : Inherits CTrovisCommunicationBase

  Protected Sub New(ByVal aDatabase As CTrovisModelDatabase, ByVal astrFileName As String, ByVal astrProtocol As String)
    MyBase.New(aDatabase, astrFileName, astrProtocol)
  End Sub 'New

  Public Shared Function Create(ByVal aDatabase As CTrovisModelDatabase, ByVal astrFileName As String, ByVal astrProtocol As String) As CTrovisCommunicationBase
    Return New CFFCommunicationBase(aDatabase, astrFileName, astrProtocol)
  End Function 'Create

  Public Overrides Function CreateCommandTable() As CCommandTable
    Return New CFFCommandTable(m_ModelDatabase)
  End Function 'CreateCommandTable

  ' Create a command description by programm
  Public Overrides Function CreateCommandDesc() As CCommandDesc
    ' Passes the model database, which CFFCommandDesc unwraps to its Database for the base
    ' description.
    Return New CFFCommandDesc(m_ModelDatabase)
  End Function 'CreateCommandDesc

  Public Overrides ReadOnly Property IsSupportReadWrite() As Boolean
    Get
      Return True
    End Get
  End Property 'IsSupportReadWrite
End Class 'CFFCommunicationBase
End Namespace
