' String keys that spell member names of the navigation node interface. Each value is identical to
' its constant's own name.
Namespace Remoting
    ''' <summary>
    ''' Definition für Konstanten des Namespace MIDETRA.DTM.GUI.Interface.Remoting
    ''' </summary>
    Namespace NodeConstants

        ''' <summary>
        ''' ATTENTION do not use keywords
        ''' </summary>
        Public Module Keys

            ''' <summary>
            ''' ChildNode and ChildNodeCount match the indexer and the child count of
            ''' IGUINavigationNode.
            ''' </summary>
            Public Const ChildNode As String = "ChildNode"
            Public Const ChildNodeCount As String = "ChildNodeCount"
            Public Const Text As String = "Text"
            Public Const Key As String = "Key"
            Public Const IsReadable As String = "IsReadable"
            Public Const IsWriteable As String = "IsWriteable"
            Public Const IsLocked As String = "IsLocked"
            Public Const HasEditableParameters As String = "HasEditableParameters"
            Public Const IsVisible As String = "IsVisible"
            ''' <summary>
            ''' GetParameters and GetNodeItemsByGuiProxy name no IGUINavigationNode member; the node
            ''' items list itself is exposed as GetNodeItems.
            ''' </summary>
            Public Const GetParameters As String = "GetParameters"
            Public Const GetNodeItems As String = "GetNodeItems"
            Public Const GetNodeItemsByGuiProxy As String = "GetNodeItemsByGuiProxy"
            Public Const SetParameter As String = "SetParameter"
            Public Const GetParameterPersistentValue As String = "GetParameterPersistentValue"
            Public Const State As String = "State"
            Public Const UpdateNodeState As String = "UpdateNodeState"
            Public Const ToolTipText As String = "ToolTipText"
            Public Const IsControl As String = "IsControl"

            Public Const IsDirectMode As String = "IsDirectMode"
            ''' <summary>
            ''' DoPreEdit and DoPostEdit match the node calls that take a client identifier.
            ''' </summary>
            Public Const DoPreEdit As String = "DoPreEdit"
            Public Const DoPostEdit As String = "DoPostEdit"

            Public Const Environment As String = "Environment"
            ''' <summary>
            ''' The node method is named GetExternalControl; ParameterConstants uses the same
            ''' GetControl string.
            ''' </summary>
            Public Const GetControl As String = "GetControl"

            Public Const IsExpanded As String = "IsExpanded"

            ''' <summary>
            ''' The only key here that names a read-write property of the node.
            ''' </summary>
            Public Const CommRequestedByGuiId As String = "CommRequestedByGuiId"

        End Module
    End Namespace


End Namespace
