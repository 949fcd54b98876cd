' String keys spelling member names of the parameter interface, each value equal to its constant's
' name, in a module named Keys like the node, item and separator sets.
Namespace Remoting
    ''' <summary>
    ''' Definition für Konstanten des Namespace MIDETRA.DTM.GUI.Interface.Remoting
    ''' </summary>
    ''' <revision>20080825</revision>
    ''' <revision>20070212</revision>
    Namespace ParameterConstants
        ''' <summary>
        ''' ATTENTION do not use keywords
        ''' </summary>
        Public Module Keys

            Public Const Name As String = "Name"
            Public Const Style As String = "Style"
            Public Const Label As String = "Label"
            Public Const ShortName As String = "ShortName"
            Public Const Help As String = "Help"
            Public Const ToolTipText As String = "ToolTipText"
            Public Const StateErrorText As String = "StateErrorText"
            Public Const DefaultValue As String = "DefaultValue"
            ''' <summary>
            ''' IGUIParameter has no DisplayValue member; the displayed value is exposed as Value.
            ''' </summary>
            Public Const DisplayValue As String = "DisplayValue"
            Public Const PersistentValue As String = "PersistentValue"
            Public Const TextLength As String = "TextLength"
            Public Const ValueList As String = "ValueList"
            Public Const RangeCount As String = "RangeCount"
            Public Const RangeMaxValues As String = "RangeMaxValues"
            Public Const RangeMinValues As String = "RangeMinValues"
            Public Const Unit As String = "Unit"
            Public Const State As String = "State"
            Public Const Source As String = "Source"
            Public Const ValueIconIndex As String = "ValueIconIndex"

            Public Const IsOutOfRange As String = "IsOutOfRange"
            ''' <summary>
            ''' IGUIParameter offers both checks as IsOutOfRange overloads, one taking a value and
            ''' one using the current value.
            ''' </summary>
            Public Const IsValueOutOfRange As String = "IsValueOutOfRange"
            Public Const IsNumeric As String = "IsNumeric"
            ''' <summary>
            ''' These checks take no user level, unlike IsReadable and IsExecutable on IGUINodeItem.
            ''' </summary>
            Public Const IsReadable As String = "IsReadable"
            Public Const IsWriteable As String = "IsWriteable"
            Public Const IsExecutable As String = "IsExecutable"
            Public Const IsAction As String = "IsAction"

            ''' <summary>
            ''' Keys for the communication, device and command error states of a parameter.
            ''' </summary>
            Public Const IsCommunicationError As String = "IsCommunicationError"
            Public Const IsDeviceError As String = "IsDeviceError"
            Public Const IsCommandError As String = "IsCommandError"

            Public Const DoPreEdit As String = "DoPreEdit"
            Public Const DoPostEdit As String = "DoPostEdit"

            ''' <summary>
            ''' Same string as in NodeConstants; the parameter's method is named GetExternalControl.
            ''' </summary>
            Public Const GetControl As String = "GetControl"

        End Module
    End Namespace
End Namespace
