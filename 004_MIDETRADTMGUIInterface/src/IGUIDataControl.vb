Option Strict On
Option Explicit On

''' <summary>
''' control adapter for internal and external controls
''' </summary>
Public Interface IGUIDataControl

    ''' <summary>
    ''' true for an external control
    ''' </summary>
    ReadOnly Property IsExternal() As Boolean

    ''' <summary>
    ''' the Windows Forms control
    ''' </summary>
    ReadOnly Property FormControl() As Control

    ''' <summary>
    ''' set the language of the control
    ''' </summary>
    ''' <param name="astrLanguage">new language</param>
    Sub SetLanguage(ByVal astrLanguage As String)

    ''' <summary>
    ''' close the control
    ''' </summary>
    ''' <returns>true if OK</returns>
    Function Close() As Boolean

    ''' <summary>
    ''' update the data of the control
    ''' </summary>
    ''' <param name="aUpdateAction">kind of update</param>
    ''' <returns>true if OK</returns>
    Function UpdateData(ByVal aUpdateAction As UpdateDataAction) As Boolean

End Interface
