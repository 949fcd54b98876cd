' String keys spelling member names of IGUINodeItem, each value identical to its constant's name.
Namespace Remoting
    ''' <summary>
    ''' MIDETRA Definition für Konstanten des Namespace MIDETRA.DTM.GUI.Interface.Remoting
    ''' </summary>
    Namespace NodeItemConstants
        ''' <summary>
        ''' NodeConstants, ParameterConstants and SeparatorConstants also declare a module named
        ''' Keys, so qualify it when more than one of these namespaces is imported.
        ''' </summary>
        Public Module Keys

            Public Const Name As String = "Name"
            Public Const IsSeparator As String = "IsSeparator"
            Public Const IsParameter As String = "IsParameter"
            Public Const GetParameter As String = "GetParameter"
            Public Const GetSeparator As String = "GetSeparator"
            Public Const IsEditable As String = "IsEditable"
            Public Const IsLocked As String = "IsLocked"
            Public Const IsVisible As String = "IsVisible"

        End Module
    End Namespace

End Namespace
