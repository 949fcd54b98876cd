Option Strict On
Option Explicit On

''' <summary>error and warning messages for dtm package</summary>
''' <remarks>
''' 19.04.2006 Fix the message strings also in the interface for errors of programming
''' </remarks>
Public Class CGUIMessages

#Region "Constants"

    'fixed messages for errors of programming and not configurable
    Private Const cErrEvaluateEntry As String = _
         "Error evaluating entry of XML Configuration (DTMCommon): table={0}, key={1}"
    ''' <summary>
    ''' Both texts are format strings: {0} takes the table and {1} the key.
    ''' </summary>
    Private Const cWarnKeyNotFound As String = _
        "Warning key not supported in XML Configuration (DTMCommon): table={0}, key={1}"

#End Region

#Region "Listing of messages for errors of programming"

    ''' <summary>
    ''' meaningful key for the message list
    ''' the numbering is lifted here to guarantee the cohorent list and enum structure
    ''' </summary>
    ''' <remarks>
    ''' always fix values for our enums to avoid misconsistencies in serialization
    ''' </remarks>
    Public Enum Keys
        ''' <summary>
        ''' Enum values are used directly as indexes into m_Message. Each key's text must sit at
        ''' the same position in the array, and a new key needs a new array entry.
        ''' </summary>
        ErrEvaluateEntry = 0
        WarnKeyNotFound = 1
    End Enum

    ''' <summary>list of messages, language and country specific</summary>
    Private Shared m_Message() As String = New String() { _
        cErrEvaluateEntry, _
        cWarnKeyNotFound}

#End Region

#Region "Publics reduced to a minimum"
    ''' <summary>
    ''' Access the text corresponding to a key
    ''' </summary>
    ''' <param name="key">meaningful key for the message</param>
    ''' <value>format string corresponding to the key</value>
    ''' <returns>format string corresponding to the key</returns>
    ''' <remarks>if you have to change the value dynamically in the application 
    ''' please use SetLanguageText()</remarks>
    Public Shared ReadOnly Property Item(ByVal key As Keys) As String
        Get
            ' A key value outside the array bounds, such as a cast integer, throws
            ' IndexOutOfRangeException.
            Return m_Message(key)
        End Get
    End Property

    ''' <summary>
    ''' sets the specified message text in the given language
    ''' </summary>
    ''' <param name="aKey">[in] key corresponding to the message text</param>
    ''' <param name="aText">[in] new text of the message which overwrites the old value</param>
    Public Shared Sub SetLanguageText(ByVal aKey As Keys, ByVal aText As String)
        ' Replaces the text for the whole process, because the array is Shared. A replacement
        ' should keep the {0} and {1} placeholders if callers format it.
        m_Message(aKey) = aText
    End Sub

#End Region

End Class
