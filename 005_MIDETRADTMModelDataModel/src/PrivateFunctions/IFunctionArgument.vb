Option Explicit On
Option Strict On

Namespace Global.MIDETRA.DTM.PrivateFunctions

    ''' <summary>
    ''' One argument that the data model hands to a private function: a parameter, directory or
    ''' separator with its value and flags.
    ''' </summary>
    Public Interface IFunctionArgument
        Sub Attach(ByVal anUserLevel As Integer)
        Function Detach(ByVal astrClient As String) As IFunctionNotify.ftEvent

        ReadOnly Property Comment() As String
        ReadOnly Property CommunicationItem() As String
        ReadOnly Property DataSource() As TDataSource
        ReadOnly Property DefaultValue() As String
        Property DirectoryFlags() As TDirectoryFlags
        Property DoubleValue() As Double
        Property ErrorMessage() As String
        ReadOnly Property ID() As String
        Property IconIndex() As Integer
        Property IntValue() As Integer
        ReadOnly Property Name() As String
        Property ParameterFlags() As TParameterFlags
        ReadOnly Property Range() As String
        Property SeparatorFlags() As TSeparatorFlags
        ReadOnly Property ShortName() As String
        Property TreeItemFlags() As TTreeItemFlags
        ReadOnly Property Unit() As String
        Property Value() As String
    End Interface

    ''' <summary>
    ''' An argument that also resolves tokens of its item.
    ''' </summary>
    Public Interface IFunctionArgumentEx
        Inherits IFunctionArgument
        Function GetObjectFromToken(ByVal a_strToken As String) As Object
    End Interface

    ''' <summary>
    ''' What a private function changed, as Detach reports it.
    ''' </summary>
    Public Interface IFunctionNotify
        <Flags()> _
        Enum ftEvent
            ftNothing = 0
            ftArgState = 1
        End Enum
    End Interface

End Namespace
