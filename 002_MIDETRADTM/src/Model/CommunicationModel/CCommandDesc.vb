Option Explicit On
Option Strict On

Namespace Model.CommunicationModel
Public Class CCommandDataType
  Public Enum eDataType
    [Boolean]
    Integer8
    Integer16
    Integer32
    Unsigned8
    Unsigned16
    Unsigned32
    Float
    [Double]
    VisibleString
    Octetstring
    TimeStamp
  End Enum

  ''' <summary>
  ''' Bytes of an elementary type; 0 for the strings, whose size the object gives.
  ''' </summary>
  Public Shared Function GetSize(ByVal aDataType As eDataType) As Integer
    Select Case aDataType
      Case eDataType.Boolean, eDataType.Integer8, eDataType.Unsigned8 : Return 1
      Case eDataType.Integer16, eDataType.Unsigned16 : Return 2
      Case eDataType.Integer32, eDataType.Unsigned32, eDataType.Float : Return 4
      Case eDataType.Double : Return 8
      Case Else : Return 0
    End Select
  End Function 'GetSize
End Class 'CCommandDataType

''' <summary>
''' Description of a device command: its name, address and items in the order of the object's
''' bytes.
''' </summary>
Public MustInherit Class CCommandDesc

  Public Structure TItem
    Public strName As String
    Public eType As CCommandDataType.eDataType
    ''' <summary>
    ''' Bytes of the item; 0 or less takes the rest of the object.
    ''' </summary>
    Public nSize As Integer

    Public Sub New(ByVal astrName As String, ByVal aeType As CCommandDataType.eDataType, ByVal anSize As Integer)
      strName = astrName
      eType = aeType
      nSize = anSize
    End Sub 'New
  End Structure 'TItem

  Protected m_strName As String = String.Empty
  Protected m_Address As CCommandAddress = Nothing
  Protected m_Items As New List(Of TItem)

  ''' <summary>
  ''' Reads the description of the command table astrTableName; False where it has none.
  ''' </summary>
  Public MustOverride Function Open(ByVal astrTableName As String) As Boolean

  Public ReadOnly Property Name() As String
    Get
      Return m_strName
    End Get
  End Property 'Name

  Public ReadOnly Property Address() As CCommandAddress
    Get
      Return m_Address
    End Get
  End Property 'Address

  Public ReadOnly Property Items() As List(Of TItem)
    Get
      Return m_Items
    End Get
  End Property 'Items
End Class 'CCommandDesc

''' <summary>
''' A command table of the model database.
''' </summary>
Public MustInherit Class CCommandTable
  Public MustOverride ReadOnly Property Address() As CCommandAddress
End Class 'CCommandTable
End Namespace
