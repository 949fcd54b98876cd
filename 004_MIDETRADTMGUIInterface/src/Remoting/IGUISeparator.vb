Namespace Remoting

    ''' <summary>
    ''' Interface for Separators in the parameterlist on the client site
    ''' </summary>
    Public Interface IGUISeparator

        ''' <summary>
        ''' name of the parameter that corresponds to xml attribute name
        ''' </summary>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' Label of the separator
        ''' </summary>
        ReadOnly Property Label() As String

        ''' <summary>
        ''' Help of the separator
        ''' </summary>
        ReadOnly Property Help() As String

        ''' <summary>
        ''' tool tip text of the separator
        ''' </summary>
        ReadOnly Property ToolTipText() As String

    End Interface

End Namespace
