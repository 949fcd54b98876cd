Namespace Remoting
    ''' <summary>
    ''' MIDETRA Definition für Konstanten des Namespace MIDETRA.DTM.GUI.Interface.Remoting
    ''' </summary>
    Namespace SeparatorConstants
        Public Module Keys

            ''' <summary>
            ''' Values match the IGUISeparator member names. "Name", "Label" and the others repeat
            ''' across the key modules, so a key string alone does not identify the object kind.
            ''' </summary>
            Public Const Name As String = "Name"
            Public Const Label As String = "Label"
            Public Const Help As String = "Help"
            Public Const ToolTipText As String = "ToolTipText"

        End Module
    End Namespace
End Namespace
