Option Strict On
Option Explicit On


Namespace Remoting

    ''' <summary>
    ''' Transit interface DS <-> GM
    ''' </summary>
    ''' <revision>
    ''' <list type="bullet">
    ''' <item>20080206 Update dataserver/mirror structures</item>
    ''' </list>
    ''' </revision>
    Public Interface IGUIObserver

        ''' <summary>
        ''' Document events for GuiEvent
        ''' </summary>
        ''' <remarks>19.02.2014 externalization Observer calls into Interface IGUIManager </remarks>
        Enum GuiManEventType
            'GUIManager
            GuiInit                         ' 00
            ''' <summary>
            ''' Values are implicit and consecutive from GuiInit = 0, and the trailing comments
            ''' record them. Inserting a member shifts every later value and makes those comments
            ''' wrong, so new events belong at the end.
            ''' </summary>
            GuiEnable                       ' 01
            GuiDisable                      ' 02
            GuiLock                         ' 03
            GuiUnlock                       ' 04
            GuiUnlockUserDialog             ' 05
            GuiUnlockUserDialogRespLock     ' 06
            GuiAppropriateGuiLabelChanged   ' 07
            GuiUpdateAll                    ' 08
            GuiCloseAll                     ' 09
            GuiValidateData                 ' 10
            GuiExit                         ' 11
            GuiCyclicRefresh                ' 12
            GuiUpdateStates                 ' 13
            DataModelCreated                ' 14
            DoWriteParameter                ' 15
            FdtUploadEnded                  ' 16
            FdtDownloadEnded                ' 17
            DoneReadNodeParameter           ' 18
            DoneWriteNodeParameter          ' 19
            DoneWriteParameter              ' 20
            SetCommunicationInProgressState ' 21
            SetCommunication                ' 22
            SetConnectionState              ' 23
            SetDataSourceState              ' 24
            SetInstanceDataSet              ' 25
            SetDeviceDiagnosisState         ' 26
            SetUserLevel                    ' 27
            SetProcessProgress              ' 28
            SetLanguage                     ' 29
            ActionUpdateGUI                 ' 30
            DataModelUpdate                 ' 31
        End Enum


        ''' <summary>
        ''' Passed to RegisterGuiObserver and DeregisterGuiObserver. The values are implicit, 0 to
        ''' 3, starting with ccUnknown.
        ''' </summary>
        Enum eControlingContext
            ccUnknown
            ccDataModel
            ccCommunication
            ccComplete
        End Enum

        ''' <summary>
        ''' execute control of Gui content
        ''' </summary>
        ''' <param name="aEvent"> aLanguage for GuiLanguageChange
        ''' aState for new DataState</param>
        ''' <param name="aEventParameter"></param>
        ''' <remarks>20.05.2014
        ''' introduce event parameter string or object to handle different but similar event types
        ''' </remarks>
        Function GUIEvent(ByVal aEvent As GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean

        ReadOnly Property InvokeId() As String

        ''' <summary>
        ''' To be sure that last used instance won't be removed or calls of processes deleted while they might/will 
        ''' be called anyway
        ''' </summary>
        ''' <remarks>
        ''' must be implemented counting the times the object is released only like VB6 releases every object when 
        ''' the last variant of this object is set to nothing. But for a multiple used object save it's name to 
        ''' eventually find and release the object and all it's subobjects at any time
        ''' 17.09.2013 Method added
        '''</remarks>
        Function Release() As Integer


    End Interface

End Namespace
