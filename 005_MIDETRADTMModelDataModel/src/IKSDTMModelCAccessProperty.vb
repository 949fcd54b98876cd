' Decides access from an access-class string, and adapts process values and separators to the
' function-argument interface. CAccessProperty reads the current value of its dependency on every
' check. With no dependency it grants access, and with an empty class it uses a fixed flag.
' Otherwise it asks a user-level table by user name or a parsed bitmask by level number.
' CValueArgument answers most interface members with empty defaults and ignores their setters, and
' exposes its process value as text, integer or double. CSeparatorArgument holds flag changes as
' pending until Detach writes them to the separator.
Option Explicit On
Option Strict On

Imports LANTAVIA.Libraries.ProcessModel
Imports LANTAVIA.Libraries.Core

Public Class CAccessProperty
    ''' <summary>
    ''' The dependency supplies the access-class string; Nothing means the property imposes no
    ''' restriction.
    ''' </summary>
    Private m_Depend As CProcessDepend = Nothing
    ''' <summary>
    ''' Result returned when the access class resolves to an empty string.
    ''' </summary>
    Private m_bEmptyGranted As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New( _
                ByVal aDepend As CProcessDepend, _
                ByVal abEmptyGranted As Boolean)
        m_Depend = aDepend
        m_bEmptyGranted = abEmptyGranted
    End Sub

    Public Sub New( _
                ByVal astrAccessClass As String, _
                ByVal abEmptyGranted As Boolean)
        m_Depend = New CConstDepend(astrAccessClass)
        m_bEmptyGranted = abEmptyGranted
    End Sub

    Protected Sub New( _
        ByVal aProperty As CAccessProperty, _
        ByVal aProvider As ICloneProvider)
        ' The dependency is cloned through the provider, while the empty-granted flag is copied as
        ' a value.
        m_Depend = CCloneDependProvider.SelfCloneOf(aProvider, aProperty.m_Depend)
        m_bEmptyGranted = aProperty.m_bEmptyGranted
    End Sub

    ''' <summary>
    ''' True only when a dependency exists, whatever its current value.
    ''' </summary>
    Protected ReadOnly Property IsAccessControled() As Boolean
        Get
            Return Not m_Depend Is Nothing
        End Get
    End Property

    Public Shared Function IsGranted( _
                    ByVal aProperty As CAccessProperty, _
                    ByVal anUserLevel As Integer) As Boolean
        ' A missing property counts as granting access to every level.
        If aProperty Is Nothing Then Return True
        Return aProperty.IsGranted(anUserLevel)
    End Function

    Public Function IsGranted(ByVal astrUser As String, _
                ByVal userLevelTable As CUserLevelTable) As Boolean
        If m_Depend Is Nothing Then Return True
        ' The class is read again on each call, so a change in the dependency's value affects
        ' later checks.
        Dim strClass As String = m_Depend.Value.ToString()
        If strClass = String.Empty Then Return m_bEmptyGranted
        ' Access by user name is granted unless the user-level table denies this user for this
        ' class.
        Return Not userLevelTable.IsDenied(astrUser, strClass)
    End Function

    Public Function IsGranted(ByVal nUserLevel As Integer) As Boolean
        If m_Depend Is Nothing Then Return True
        Dim strClass As String = m_Depend.Value.ToString()
        If strClass = String.Empty Then Return m_bEmptyGranted
        ' The class string is parsed as a CBitmask, and access depends on whether nUserLevel is
        ' set in it.
        Dim objBm As CBitmask = CBitmask.Parse(strClass)
        Return objBm.IsSet(nUserLevel)
    End Function

    Public Function IsDenied(ByVal astrUser As String, _
            ByVal userLevelTable As CUserLevelTable) As Boolean
        ' Both IsDenied overloads are the exact negation of the matching IsGranted.
        Return Not IsGranted(astrUser, userLevelTable)
    End Function

    Public Function IsDenied(ByVal nUserLevel As Integer) As Boolean
        Return Not IsGranted(nUserLevel)
    End Function

End Class

Public Class CValueArgument
    Implements IFunctionArgumentEx

    ''' <summary>
    ''' Level passed to Attach; this class stores it but does not read it.
    ''' </summary>
    Protected m_nUserLevel As Integer = 0
    ''' <summary>
    ''' Source for Value, IntValue and DoubleValue; when it is Nothing they give "", 0 and 0.
    ''' </summary>
    Protected m_Value As CProcessValue = Nothing

    Protected Sub New()
    End Sub

    Public Sub New(ByVal aValue As CProcessValue)
        m_Value = aValue
    End Sub

    Public Overridable Sub Attach(ByVal anUserLevel As Integer) Implements IFunctionArgument.Attach
        m_nUserLevel = anUserLevel
    End Sub

    ''' <summary>
    ''' Returns the default event value; subclasses combine their own events with it.
    ''' </summary>
    Public Overridable Function Detach(ByVal astrClient As String) As IFunctionNotify.ftEvent Implements IFunctionArgument.Detach
        Return Nothing
    End Function

    Public Overridable ReadOnly Property Comment() As String Implements IFunctionArgument.Comment
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable ReadOnly Property CommunicationItem() As String Implements IFunctionArgument.CommunicationItem
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Members like this one return Nothing, which for enum and Integer types is their zero value.
    ''' </summary>
    Public Overridable ReadOnly Property DataSource() As MIDETRA.DTM.PrivateFunctions.TDataSource Implements IFunctionArgument.DataSource
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultValue() As String Implements IFunctionArgument.DefaultValue
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property DirectoryFlags() As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags Implements IFunctionArgument.DirectoryFlags
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags)
        End Set
    End Property

    Public Overridable Property DoubleValue() As Double Implements IFunctionArgument.DoubleValue
        Get
            If m_Value Is Nothing Then Return 0
            Dim fValue As Double = 0
            ' GetConvertValue fills fValue through its argument; the 0 set above stays when the
            ' value is Nothing.
            m_Value.GetConvertValue(fValue)
            Return fValue
        End Get
        Set(ByVal Value As Double)
        End Set
    End Property

    Public Overridable Property ErrorMessage() As String Implements IFunctionArgument.ErrorMessage
        Get
            Return String.Empty
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Overridable Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IFunctionArgumentEx.GetObjectFromToken
        Return Nothing
    End Function

    Public Overridable ReadOnly Property ID() As String Implements IFunctionArgument.ID
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property IconIndex() As Integer Implements IFunctionArgument.IconIndex
        Get
            Return Nothing
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Overridable Property IntValue() As Integer Implements IFunctionArgument.IntValue
        Get
            If m_Value Is Nothing Then Return 0
            Dim nValue As Integer = 0
            m_Value.GetConvertValue(nValue)
            Return nValue
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Overridable ReadOnly Property Name() As String Implements IFunctionArgument.Name
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property ParameterFlags() As MIDETRA.DTM.PrivateFunctions.TParameterFlags Implements IFunctionArgument.ParameterFlags
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TParameterFlags)
        End Set
    End Property

    Public Overridable ReadOnly Property Range() As String Implements IFunctionArgument.Range
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property SeparatorFlags() As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags Implements IFunctionArgument.SeparatorFlags
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags)
        End Set
    End Property

    Public Overridable ReadOnly Property ShortName() As String Implements IFunctionArgument.ShortName
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property TreeItemFlags() As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags Implements IFunctionArgument.TreeItemFlags
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags)
        End Set
    End Property

    Public Overridable ReadOnly Property Unit() As String Implements IFunctionArgument.Unit
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable Property Value() As String Implements IFunctionArgument.Value
        Get
            If m_Value Is Nothing Then Return String.Empty
            Return m_Value.ToString()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

End Class

Public Class CSeparatorArgument
    Inherits CValueArgument
    Protected m_Separator As CSeparator = Nothing
    ''' <summary>
    ''' Pending flag changes; while IsNull reports true, the separator's own properties are used.
    ''' </summary>
    Private m_SeparatorFlags As CArgProperties = New CArgProperties()

    Public Sub New(ByVal aSeparator As CSeparator)
        m_Separator = aSeparator
    End Sub

    Public Overrides Function Detach(ByVal astrClient As String) As IFunctionNotify.ftEvent
        Dim ftResult As IFunctionNotify.ftEvent = IFunctionNotify.ftEvent.ftNothing
        ' Pending flags are written to the separator only on Detach, which then signals
        ' ftArgState.
        If Not m_SeparatorFlags.IsNull Then
            m_Separator.ArgProperties = m_SeparatorFlags
            ftResult = IFunctionNotify.ftEvent.ftArgState
        End If
        Return ftResult Or MyBase.Detach(astrClient)
    End Function

    Public Overrides ReadOnly Property ID() As String
        Get
            Return m_Separator.Name
        End Get
    End Property

    Public Overrides Function GetObjectFromToken(ByVal a_strToken As String) As Object
        Dim objValue As CProcessValue = m_Separator.GetValueFromTypeKey(a_strToken, "_SEPARATOR")
        ' Is compares references, so only the shared Empty instance counts as "no value" and gives
        ' Nothing.
        If objValue Is LANTAVIA.Libraries.ProcessModel.CProcessValue.Empty Then Return Nothing
        Return objValue.ToString()
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return m_Separator.Label
        End Get
    End Property

    Public Overrides Property SeparatorFlags() As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags
        Get
            ' A pending change takes precedence over the flags stored on the separator.
            If Not m_SeparatorFlags.IsNull Then Return m_SeparatorFlags.SeparatorFlags
            Dim objArgProperties As CArgProperties = m_Separator.ArgProperties
            Return objArgProperties.SeparatorFlags
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags)
            Dim objArgProperties As CArgProperties = m_Separator.ArgProperties
            ' A value equal to the separator's current flags creates no pending change, so Detach
            ' then has nothing to write.
            If objArgProperties.SeparatorFlags <> Value Then _
                m_SeparatorFlags = New CArgProperties(Value)
        End Set
    End Property

End Class
