Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for Parameters in the parameterlist on the client site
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
    ''' 
    ''' 17.02.2014
    ''' Short review to harmonize property attributes.
    ''' - Attributes that depend on the node path and the userlevel e.g. IsLocked, IsVisible etc 
    '''   must get the User level as InputValue and should be a get only.
    '''   They may return a error code if the object is no longer available
    ''' - Methods that depend on the node path only e.g. DoPreEdit must get the requestor as InputValue
    ''' - Attributes that just return a state without dependency to the node path or the userlevel 
    '''   e.g. IsUpperCase
    '''   They should return a generic Adapter to the respective sub-control to shorten access from outside objects. 
    '''  
    ''' </summary>
    ''' <revision>
    ''' <list type="bullet">
    ''' <item>13.02.2008 add comments</item>
    ''' <item>22.10.2007 add tooltiptext</item>
    ''' <item>08.10.2007 add InvalidModified and ParameterIconIndex functions</item>
    ''' <item>08.08.2007 add comments</item>
    ''' <item>20070418 Add rangecheck, add validity/communication/device error</item>
    ''' <item>12.07.2010 Begin changes to use a client Data-Interface, a client Node-Item interface, and a client Parameter interface</item>
    ''' <item>17.02.2014 Short review to harmonize property attributes.</item>
    ''' </list>
    ''' </revision>
    Public Interface IGUIParameter

        ''' <summary>
        ''' name of the parameter that corresponds to xml attribute name
        ''' it should never be changed by the system. Therefore is must be unique based on the parameter type
        ''' </summary>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' return current display value of the parameter object in its string format
        ''' </summary>
        ''' <value>actual modified value or device value if unmodified</value>
        ''' <returns>current display value of the parameter</returns>
        ReadOnly Property Value() As String

        ''' <summary>
        ''' return default value of the parameter object in its string format
        ''' </summary>
        ''' <value>default value of the parameter</value>
        ''' <returns>default value of the parameter</returns>
        ReadOnly Property DefaultValue() As String

        ''' <summary>
        ''' return last write or read value dependent on current configuration
        ''' </summary>
        ''' <returns>persistent value of the parameter dependent on the configuration</returns>
        Default ReadOnly Property PersistentValue(ByVal aNode As Remoting.IGUINavigationNode) As String

        ''' <summary>
        ''' Bounds are strings like every value of this interface. Numeric comparison needs
        ''' conversion first.
        ''' </summary>
        ReadOnly Property RangeMinValueAbsolute() As String
        ReadOnly Property RangeMaxValueAbsolute() As String
        '''<summary>
        '''For these parameter_s the possible value range may be divided into major ranges.
        '''</summary>
        ReadOnly Property RangeCount() As Integer     'range-count 0= no range defined

        ''' <summary>Returnes range of max values </summary>
        ReadOnly Property RangeMaxValues() As String()

        ''' <summary>Returnes range of min values </summary>
        ReadOnly Property RangeMinValues() As String()

        ''' <summary>Reporting whether the current value lays out of a
        ''' major range.</summary>
        ''' <param name="aValue">The value to be checked.The current value if empty string</param>
        Function IsOutOfRange(ByVal aValue As String) As Boolean

        ''' <summary>Reporting whether the current value lays out of a
        ''' major range.</summary>
        Function IsOutOfRange() As Boolean

        ''' <summary>
        ''' return the label of the parameter object for display in the controls
        ''' </summary>
        ReadOnly Property Label() As String

        ''' <summary>
        ''' return the short name of the parameter object for display in the controls
        ''' </summary>
        ReadOnly Property ShortName() As String

        ''' <summary>
        ''' return help id of the parameter object to access language sensitive context help
        ''' </summary>
        ReadOnly Property Help() As String

        ''' <summary>
        ''' return tooltip text/label of the parameter object to display language sensitive as tooltip
        ''' </summary>
        ReadOnly Property ToolTipText(ByVal aNode As IGUINavigationNode) As String

        ''' <summary>
        ''' return the measure unit of the parameter object for display following the actual parameter value 
        ''' </summary>
        ReadOnly Property Unit() As String

        ''' <summary>
        ''' return the representation style in the controls
        ''' <code>
        ''' None                No parameter control
        ''' Text                change value by direct input with validity-check,
        '''                     input may be restricted by rangechecks and/or maxinputlength
        ''' List                select value out of list
        ''' BitList             select values for multiple flags
        ''' Check               boolean trigger (e.g. checkbox)
        ''' Button              custom button parameter dependent control 
        ''' ButtonExternControl custom button parameter dependent control is called in extra window
        ''' </code>
        ''' </summary>
        ReadOnly Property Style() As ParameterStyle

        ''' <summary>
        ''' return true if value is decimal
        ''' </summary>
        ReadOnly Property IsNumeric() As Boolean

        ''' <summary>
        ''' return maximum number of input characters required while editing
        ''' </summary>
        ReadOnly Property TextLength() As Integer

        ''' <summary>
        ''' return true if value is readable dependent on data length
        ''' </summary>
        ReadOnly Property IsReadable() As Boolean

        ''' <summary>
        ''' return true if value is writeable dependent on data length
        ''' </summary>
        ReadOnly Property IsWriteable() As Boolean

        ''' <summary>
        ''' return true if value is executable dependent on data length
        ''' </summary>
        ReadOnly Property IsExecutable() As Boolean

        ''' <summary>
        ''' return true if parameter is only used as trigger of an action or operation (may be a sub operation)
        ''' </summary>
        ReadOnly Property IsAction() As Boolean

        ''' <summary>
        '''  return the possible parameter values 
        ''' </summary>
        ReadOnly Property ValueList() As String

        ''' <summary>
        ''' is parameter State = PARAM_ERROR_DEV_COMMUNICATION
        ''' </summary>
        ReadOnly Property IsCommunicationError() As Boolean

        ''' <summary>
        ''' is parameter State = PARAM_ERROR_DEVICE
        ''' </summary>
        ReadOnly Property IsDeviceError() As Boolean

        ''' <summary>
        ''' is parameter State = PARAM_ERROR_DEV_COMMAND
        ''' </summary>
        ReadOnly Property IsCommandError() As Boolean

        ''' <summary>
        ''' ParameterState is a Flags enum, so a state can combine bits. For example, Changed Or
        ''' Invalide is 6. Test single states with And rather than equality.
        ''' </summary>
        ReadOnly Property State() As ParameterState
        ''' <summary>
        ''' Text describing State. It is read separately from State, so it is not tied to a single
        ''' flag.
        ''' </summary>
        ReadOnly Property StateErrorText() As String

        ''' <summary>
        ''' source of parameter value ({INITIAL, DATASET, DEVICE} is the only list where parameter value can be taken from)
        ''' </summary>
        ReadOnly Property Source() As ParameterSource

        ''' <summary>
        ''' Prepare parameter editing
        ''' </summary>
        ''' <param name="astrClient">client info</param>
        ''' <returns>success or failure</returns>
        Function DoPreEdit(ByVal astrClient As String) As Boolean

        ''' <summary>
        ''' Unprepare parameter editing
        ''' </summary>
        ''' <param name="astrClient">client info</param>
        ''' <returns>success or failure</returns>
        Function DoPostEdit(ByVal astrClient As String) As Boolean

        'extend container into interface

        ''' <summary>
        ''' return the ExternalControl, only available if "Control" property set
        ''' </summary>
        ''' <returns>External Control</returns>
        Function GetExternalControl() As IGUIExternalControl

        ''' <summary>
        ''' Get the default icon array index for the parameter dependent on its value state (Normal/Error/Warning/Info)
        ''' </summary>
        ''' <value>for internal use only, i.e. not in interface</value>
        ''' <returns>current selected icon id</returns>
        ''' <remarks>
        ''' 16.06.2016
        ''' January 21, 2011 no longer public.
        ''' </remarks>
        ReadOnly Property ValueIconIndex() As Integer

        ''' <summary>
        ''' check if the parameter was modified invalid in the group e.g. after a failed write
        ''' </summary>
        ''' <remarks>
        ''' 08.10.2007
        ''' </remarks>
        ReadOnly Property IsInvalidModified() As Boolean

        ''' <summary>
        ''' get the ParameterIcon
        ''' </summary>
        ''' <remarks>
        ''' 08.10.2007
        ''' </remarks>
        ReadOnly Property ParameterIconIndex() As Integer

        ''' <summary>
        ''' Per the summary, this is a plain state attribute that depends on neither the node path
        ''' nor the user level.
        ''' </summary>
        ReadOnly Property IsUpperCase() As Boolean

        ''' <summary>
        ''' The only member of this interface with a setter. Implementations must support both
        ''' reading and writing it.
        ''' </summary>
        Property ProtectedByEdit() As Boolean

    End Interface

End Namespace
