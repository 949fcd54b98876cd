Option Explicit On
Option Strict On

Namespace Model.CommunicationModel
''' <summary>
''' A device command: the object its description names, the values of its items and the status
''' of its last transaction.
''' </summary>
Public Class CCommand

  Private m_Desc As CCommandDesc
  Private m_Values As Object()
  Private m_Status As CCommandStatus = Nothing

  Public Sub New(ByVal aDesc As CCommandDesc)
    m_Desc = aDesc
    ReDim m_Values(aDesc.Items.Count - 1)
  End Sub 'New

  Public ReadOnly Property Desc() As CCommandDesc
    Get
      Return m_Desc
    End Get
  End Property 'Desc

  Public ReadOnly Property Address() As CCommandAddress
    Get
      Return m_Desc.Address
    End Get
  End Property 'Address

  Public Property Status() As CCommandStatus
    Get
      Return m_Status
    End Get
    Set(ByVal Value As CCommandStatus)
      m_Status = Value
    End Set
  End Property 'Status

  ''' <summary>
  ''' Value of the item at anIndex, typed by its data type (Single, Integer, Date, Byte(), ...).
  ''' </summary>
  Public Property Value(ByVal anIndex As Integer) As Object
    Get
      Return m_Values(anIndex)
    End Get
    Set(ByVal Value As Object)
      m_Values(anIndex) = Value
    End Set
  End Property 'Value
End Class 'CCommand

Public Class CCommandList : Inherits List(Of CCommand)
End Class 'CCommandList

''' <summary>
''' Address of a command's object in the device.
''' </summary>
Public MustInherit Class CCommandAddress
  Public MustOverride ReadOnly Property IsValid() As Boolean
End Class 'CCommandAddress

''' <summary>
''' Result of a command's transaction: a communication error, or the device's response codes.
''' </summary>
Public MustInherit Class CCommandStatus

  Protected m_CommunicationError As Integer = 0
  Protected m_CommunicationErrorText As String = String.Empty
  Protected m_ProtocolError As Byte() = Nothing
  Protected m_RespCodes As Byte() = Nothing

  Public Sub New(ByVal abHasResponseData As Boolean)
  End Sub 'New

  ''' <summary>
  ''' Response codes of a device that reports no error.
  ''' </summary>
  Protected MustOverride ReadOnly Property DefaultRespCode() As Byte()

  Public Overridable ReadOnly Property AdditionalDescription() As String
    Get
      Return String.Empty
    End Get
  End Property 'AdditionalDescription

  Public ReadOnly Property CommunicationError() As Integer
    Get
      Return m_CommunicationError
    End Get
  End Property 'CommunicationError

  Public ReadOnly Property CommunicationErrorText() As String
    Get
      Return m_CommunicationErrorText
    End Get
  End Property 'CommunicationErrorText

  Public ReadOnly Property RespCodes() As Byte()
    Get
      If m_RespCodes Is Nothing Then Return DefaultRespCode
      Return m_RespCodes
    End Get
  End Property 'RespCodes
End Class 'CCommandStatus
End Namespace
