Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for the items of a navigation node on the client site
    ''' that may be parameters or separators
    ''' </summary>
    Public Interface IGUINodeItem

        ''' <summary>
        ''' name of the node item
        ''' </summary>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' true if the node item is a parameter
        ''' </summary>
        ReadOnly Property IsParameter() As Boolean

        ''' <summary>
        ''' true if the node item is a separator
        ''' </summary>
        ReadOnly Property IsSeparator() As Boolean

        ''' <summary>
        ''' return the parameter interface of the node item
        ''' </summary>
        ReadOnly Property GetParameter() As IGUIParameter

        ''' <summary>
        ''' return the separator interface of the node item
        ''' </summary>
        ReadOnly Property GetSeparator() As IGUISeparator

        ''' <summary>
        ''' visibility of the node item for the given user level
        ''' </summary>
        ''' <param name="anUserLevel">user level</param>
        Function IsVisible(ByVal anUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node item is locked for the given user level
        ''' </summary>
        ''' <param name="anUserLevel">user level</param>
        Function IsLocked(ByVal anUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node item is executable for the given user level
        ''' </summary>
        ''' <param name="anUserLevel">user level</param>
        Function IsExecutable(ByVal anUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node item is editable for the given user level
        ''' </summary>
        ''' <param name="anUserLevel">user level</param>
        Function IsEditable(ByVal anUserLevel As Integer) As Boolean

        ''' <summary>
        ''' check if the node item is readable for the given user level
        ''' </summary>
        ''' <param name="anUserLevel">user level</param>
        Function IsReadable(ByVal anUserLevel As Integer) As Boolean

    End Interface

End Namespace
