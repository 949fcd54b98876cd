Option Explicit On
Option Strict On

Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace Model.DataServer
''' <summary>
''' Base of the DTM's model: how the communication model of a protocol is created over the
''' model database.
''' </summary>
Public Class CTrovisModelBase

  Public Delegate Function CreateCommunicationBase(ByVal aDatabase As CTrovisModelDatabase, ByVal astrFileName As String, ByVal astrProtocol As String) As CTrovisCommunicationBase
  Public Delegate Function CreateCommunicationModule(ByVal aCommunicationBase As CTrovisCommunicationBase) As CTrovisCommunicationModule

  ''' <summary>
  ''' The creators of a protocol (its bus category); further creators passed in are not kept.
  ''' </summary>
  Public Structure TCreators
    Public strProtocol As String
    Public CommunicationBaseCreator As CreateCommunicationBase
    Public CommunicationModuleCreator As CreateCommunicationModule

    Public Sub New(ByVal astrProtocol As String, ByVal aCommunicationBaseCreator As CreateCommunicationBase, _
                   ByVal aCommunicationModuleCreator As CreateCommunicationModule, ByVal ParamArray aOtherCreators As [Delegate]())
      strProtocol = astrProtocol
      CommunicationBaseCreator = aCommunicationBaseCreator
      CommunicationModuleCreator = aCommunicationModuleCreator
    End Sub 'New
  End Structure 'TCreators
End Class 'CTrovisModelBase
End Namespace
