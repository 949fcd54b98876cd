Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for Nodes in the navigation tree on the client site
    ''' 
    ''' 12.07.2010
    ''' Begin changes to use a client Data-Interface, a client Node-Item interface, and a client Parameter interface
    '''         only to interact internally with and between
    '''              - the Gui controls
    '''              - the Documentation creator
    '''              - the GuiRemoteProxies over idl and http i.e. later on any command transport via TcpProxies
    '''         The Node-Item, Parameter, and Separator interfaces provide access to all objects attributes. 
    '''         therefore don't use the 
    '''         FOREIGN xml strings any longer like the 
    '''              - xPath for the documentation creation in the XML transformation or 
    '''              - paths to the xml nodes that represent the attributes of the respective objects.
    ''' Continue by defining an Interface for Environement functions.
    ''' 17.02.2014
    ''' Short review to harmonize property attributes.
    ''' - Attributes that depend on the node path and the userlevel e.g. IsLocked, IsVisible etc 
    '''   must get the User level as InputValue and should be a get only.
    '''   They may return a error code if the object is no longer available
    ''' - Methods that depend on the node path only e.g. DoPreEditm must get the requestor as InputValue
    ''' - Attributes that just return a state without dependency to the node path or the userlevel 
    '''   e.g. IsControl
    '''   They should return a generic Adapter to the respective sub-control to shorten access from outside objects. 
    ''' 12.03.2014
    ''' - Harmonize environment handling (ABAP-comparible)
    ''' - IGUINavigationNode                        Introduce IGUIAppEnvironment
    '''   4 relevant attributes & 
    '''         1 additional function    -->            move to sub-interface GUIEnvironment
    ''' </summary>
    ''' <revision>
    ''' 12.07.2010
    ''' Begin changes to use a client Data-Interface, a client Node-Item interface, and a client Parameter interface
    ''' 12.03.2014
    ''' - Harmonize environment handling (ABAP-comparible)
    ''' - IGUINavigationNode                        Introduce IGUIAppEnvironment
    '''   4 relevant attributes & 
    '''         1 additional function    -->            move to sub-interface GUIEnvironment
    ''' </revision>
    Public Interface IGUINavigationNode

#Region "childhandler and children data"

        ''' <summary>
        ''' return child node in the navigation tree with given index
        ''' </summary>
        ''' <param name="aChildNodeIndex">index of the child element</param>
        ''' <returns>child object corresponding to the given index or nothing if the index is not existing</returns>
        ''' <revision>20080211</revision>
        Default ReadOnly Property ChildNode(ByVal aChildNodeIndex As Integer) As IGUINavigationNode

        ''' <summary>
        ''' return number of child nodes dependent on the current usage
        ''' </summary>
        ''' <value>number of child nodes</value>
        ''' <returns>count of child nodes</returns>
        ''' <revision>20080211</revision>
        ReadOnly Property ChildNodeCount() As Integer
#End Region

#Region "Selection Node"

        ''' <summary>
        ''' text representing a navigation node
        ''' </summary>
        ReadOnly Property Text() As String

        ''' <summary>
        ''' key representing a navigation node
        ''' </summary>
        ReadOnly Property Key() As String

        ''' <summary>
        ''' Check if a node is readable
        ''' </summary>
        ''' <param name="aUserLevel">User level</param>
        ''' <param name="aNodeChildOption">Node and Child</param>
        ''' <returns> True if at least one readable parameter exists within or below node</returns>
        ReadOnly Property IsReadable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean

        ''' <summary>
        ''' Check if a node is writeable
        ''' </summary>
        ''' <param name="aUserLevel">User level</param>
        ''' <param name="aNodeChildOption">Node and Child</param>
        ''' <returns> True if at least one writeable parameter exists within or below node</returns>
        ReadOnly Property IsWriteable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean

        ''' <summary>
        ''' Check if a node is locked
        ''' </summary>
        ''' <param name="aUserLevel">User level</param>
        ReadOnly Property IsLocked(ByVal aUserLevel As Integer) As Boolean

        ''' <summary>
        ''' Check if a node has editable parameters
        ''' </summary>
        ''' <param name="aUserLevel">User level</param>
        ''' <param name="aNodeChildOption">Node and Child</param>
        ReadOnly Property HasEditableParameters(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean

        ''' <summary>
        ''' visibility of the node for the given user group
        ''' </summary>
        ''' <revision>
        ''' 11.10.2011 
        ''' </revision>
        Function IsVisible(ByVal aUserLevel As Integer) As Boolean

        ''' <summary>
        ''' return all items of the navigation node that may be parameters or separators
        ''' including implicit children and importchildren e.g. mergechildren
        ''' provides an unified list version for NodeChildren Getparameters andGetSeparators
        ''' </summary>
        ''' <value>number of node items on the base level plus the explicit children</value>
        ''' <remarks>may be used instead of NodeChildren GetParameters and GetSeparators 
        ''' that should no longer appear within the client code</remarks>
        ReadOnly Property NodeItemsCount() As Integer

        ''' <summary>
        ''' return all items of the navigation node that may be parameters or separators
        ''' including implicit children and importchildren e.g. mergechildren
        ''' provides an unified list version for NodeChildren Getparameters andGetSeparators
        ''' </summary>
        ''' <returns>list of IGUINodeItem interfaces to eventually check IsParameter and IsSeparator</returns>
        ''' <remarks>may be used instead of NodeChildren GetParameters and GetSeparators 
        ''' that should no longer appear within the client code</remarks>
        Function GetNodeItems() As ArrayList

        ''' <summary>
        ''' SetParameter for a named parameter of a navigation node
        ''' </summary>
        ''' <param name="aParameterName">sign: name of a parameter</param>
        ''' <param name="aUserLevel">sign: user level</param>
        ''' <param name="aValue">sign: Read as string array for bitlists and singlevalue for other parameters</param>
        Sub SetParameter(ByVal aParameterName As String, ByVal aUserLevel As Integer, ByVal aValue As String)

        ''' <summary>
        ''' returns a group parameter value if it is part of its
        ''' restorable group parameters
        ''' </summary>
        ''' <param name="aParameterName">
        ''' name of the restorable group parameter value</param>
        ''' <returns>returns the setting of the restorable parameter.
        ''' returns nothing if the parameter is not part of the
        ''' restorable group parameters</returns>
        ''' <remarks>only included for groups that are readable/writable</remarks>
        Function GetParameterPersistentValue(ByVal aParameterName As String) As String
#End Region

#Region "manage and provide state information"

        'reduce to NodeState, minimum property state information
        'the other properties are managed and only accessible at GUI-Manager level
        'discard functions less needed

        ''' <summary>
        ''' State of the navigation node
        ''' </summary>
        ''' <value>ParameterState enumeration</value>
        ReadOnly Property State() As ParameterState

        ''' <summary>
        ''' State of the navigation node even for action groups
        ''' </summary>
        Function UpdateNodeState() As ParameterState

        ''' <summary>
        ''' tool tip text for the navigation node
        ''' </summary>
        ReadOnly Property ToolTipText(ByVal aParameterName As String) As String

        ''' <summary>
        ''' check if the navigation node is a control i.e. subordinate up to the next navigation group
        ''' is no longer following the folder concept
        ''' </summary>
        ''' <value>boolean true for control navigation node</value>
        ''' <remarks>this construct must be hard coded and can not be descoped based on table entries</remarks>
        ReadOnly Property IsControl() As Boolean

#End Region

#Region "directmode and dataserver specific events"

        ''' <summary>
        ''' Check if direct mode is possible
        ''' </summary>
        ''' <value>True if direct mode is possible</value>
        ReadOnly Property IsDirectMode() As Boolean

        ''' <summary>
        ''' Prepare parameter editing
        ''' </summary>
        ''' <param name="astrClient">identification of client</param>
        ''' <returns>Operation success</returns>
        Function DoPreEdit(ByVal astrClient As String) As Boolean

        ''' <summary>
        ''' Set parameter persistent value
        ''' </summary>
        ''' <param name="astrClient">identification of client</param>
        ''' <returns>Operation success</returns>
        Function DoPostEdit(ByVal astrClient As String) As Boolean

#End Region

#Region "GuiObserver specific interface"
        ''' <summary>
        ''' return Environment class instance with fundamental host functions
        ''' </summary>
        ''' <value>Environment class instance</value>
        ''' <revision>06.03.2008</revision>
        ReadOnly Property Environment() As IGUIAppEnvironment

#End Region

#Region "control handling"

        ''' <summary>
        ''' get the ExternalControl, only available if "Control" property set
        ''' </summary>
        ''' <returns>IDTMGUIExternalControl</returns>
        ''' <remarks>30.10.2007</remarks>
        Function GetExternalControl() As IGUIExternalControl

#End Region

#Region "ExpandEvent"

        ''' <summary>
        ''' Check if node is expanded
        ''' </summary>
        ''' <returns>is the node expanded</returns>
        Function IsExpanded(ByVal aUserLevel As Integer) As Boolean

#End Region

#Region "communication queueing"
        ''' <summary>
        ''' get/set the invoke id of the GUI requesting a read or write from the device
        ''' </summary>
        ''' <value>client GUI invoke id</value>
        ''' <remarks>05.02.2008</remarks>
        Property CommRequestedByGuiId() As String

#End Region

#Region "Printing and Documentation"

        ''' <summary>
        ''' check if the group contains at least one parameter modified invalid for documentation
        ''' </summary>
        ''' <param name="aCheckChilds">flag to check child groups, too</param>
        ''' <param name="aUserLevel">current user level</param>
        ''' <returns>true if an invalid modified parameter is included</returns>
        ''' <remarks>
        ''' 08.08.2007
        ''' 05.02.2008
        ''' </remarks>
        Function IsInvalidModified(ByVal aCheckChilds As Boolean, ByVal aUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node contains at least one parameter modified valid for reporting
        ''' </summary>
        ''' <param name="aCheckChilds">flag to check child groups, too</param>
        ''' <param name="aUserLevel">current user level</param>
        ''' <returns>true if a valid modified parameter is included</returns>
        ''' <remarks>
        ''' 05.02.2008 aUserLevel handling
        ''' 29.10.2007 page protection removed
        ''' </remarks>
        Function IsValidModified(ByVal aCheckChilds As Boolean, ByVal aUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node contains at least one parameter modified valid for reporting
        ''' </summary>
        ''' <returns>true if a valid modified parameter is included</returns>
        ''' <remarks>20071023</remarks>
        Function IsModified() As Boolean

        ''' <summary>
        ''' check if the parameter is printable
        ''' </summary>
        ''' <param name="aUserLevel">current user level</param>
        ''' <param name="aNodeChildOption">Node and Child</param>
        ''' <returns>true if the parameter is printable</returns>
        ''' <remarks>05.02.2008 aUserLevel handling</remarks>
        ReadOnly Property IsPrintable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean

#End Region

    End Interface

End Namespace
