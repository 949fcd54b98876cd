Option Strict On
Option Explicit On

Imports System.Xml
#Region "listing of metadata read from the xml description"


''' <summary>
''' Entity of the xml configuration files e.g. common  toolbar
''' </summary>
Public Enum TableNames
    ''' <summary>
    ''' DTM_GUI_COMMON = 0; the rest follow implicitly, 1 to 6. Inserting a table shifts every
    ''' later value.
    ''' </summary>
    DTM_GUI_COMMON = 0
    DTM_GUI_IDENT_AREA
    DTM_GUI_TOOLBAR
    DTM_GUI_NAVIGATION
    DTM_GUI_APP_AREA
    DTM_GUI_ACT_AREA
    DTM_GUI_STATUSBAR
End Enum

''' <summary>
''' Navigation child behaviour options
''' </summary>
Public Enum NodeChildOption
    ''' <summary>
    ''' Values 0, 1 and 2. They choose whether only the node, only its children, or both are
    ''' checked.
    ''' </summary>
    nodeOnly = 0
    childsOnly
    nodeAndChilds
End Enum

''' <summary>
''' Rood parameter state used for parameter and root node state display
''' </summary>
<Flags()> Public Enum ParameterState
    ''' <summary>
    ''' Flags start at 1, so 0 has no name and means no state bit set. Combined values add up,
    ''' for example Changed Or Dynamic = 10.
    ''' </summary>
    UnChanged = 1      '0x01
    Changed = 2        '0x02
    Invalide = 4        '0x04
    Dynamic = 8        '0x08
    Insecure = 16       '0x10
End Enum

''' <summary>
''' Rood parameter source used for parameter and root node state display
''' </summary>
Public Enum ParameterSource As Integer
    ''' <summary>
    ''' Values are explicit, so reordering the members does not change them.
    ''' </summary>
    Initial = 0
    Dataset = 1
    Device = 2
End Enum

''' <summary>
''' Action area button types used for instanciation of data management processes
''' </summary>
Public Enum ActionAreaButton
    None
    Cancel
    Close
    Apply
    Ok
End Enum

'TYPE ATTRIBUTE Type_Parameter: style information to be displayed
Public Enum ParameterStyle
    ''' <summary>
    ''' None = 0 means no parameter control. The other styles follow as 1 to 6 in declaration
    ''' order.
    ''' </summary>
    None = 0
    Text
    List
    BitList
    Check
    Button
    ButtonExternControl
End Enum

''' <summary>
''' Implicit values 0 to 2 in declaration order.
''' </summary>
Public Enum UpdateDataAction
    DataModel
    Apply
    SetCommunication
End Enum

Public Enum DeviceDiagnosisStates
    None
    Failure
    FuncCheck
    OffSpec
    Maintenance
    Valid
    Inactive
End Enum

Public Enum UserRoleStates
    Observer
    ''' <summary>
    ''' Brackets are required because Operator is a reserved word in Visual Basic.
    ''' </summary>
    [Operator]
    Maintenance
    PlanningEngineer
    Administrator
    OEM
End Enum

#End Region

Namespace Remoting

    ''' <summary>
    ''' Instance dataset state
    ''' </summary>
    Public Enum InstanceDataSetStates As Integer
        ''' <summary>
        ''' Implicit values, from None = 0 to InvalidModified = 4.
        ''' </summary>
        None
        Initial
        AllDataLoaded
        ValidModified
        InvalidModified
    End Enum

    ''' <summary>
    ''' Data source states
    ''' </summary>
    Public Enum DataSourceStates
        ''' <summary>
        ''' Implicit values, from None = 0 to DatasetLockedDeviceLocked = 10. Inserting a member
        ''' shifts every later state.
        ''' </summary>
        None
        Initial
        InitialLocked
        Dataset
        DatasetLocked
        Device
        DeviceLocked
        DatasetDevice
        DatasetLockedDevice
        DatasetDeviceLocked
        DatasetLockedDeviceLocked
    End Enum

    ''' <summary>
    ''' Connection states
    ''' </summary>
    Public Enum ConnectionStates
        ''' <summary>
        ''' Implicit values, from None = 0 to CommunicationSet = 8.
        ''' </summary>
        None
        Connecting
        Validating
        ValidConnected
        InvalidConnected
        Disconnecting
        Disconnected
        Disturbed
        CommunicationSet
    End Enum

    ''' <summary>
    ''' Communication states
    ''' </summary>
    Public Enum CommunicationInProgressStates
        None
        CommunicationInProgress
    End Enum

End Namespace
