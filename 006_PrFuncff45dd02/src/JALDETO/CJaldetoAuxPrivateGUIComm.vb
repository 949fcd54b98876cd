Imports MIDETRA.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' Base of the plug-in's panels: keeps the arguments and the environment that the host handed
    ''' in, a translator for the panel's texts, and runs the panel's device transactions through the
    ''' host's communication. Each transaction ends in CommTransactionsFinished or
    ''' CommTransactionsFinishedWithError.
    ''' </summary>
    Public Class CJaldetoAuxPrivateGUIComm
        Inherits System.Windows.Forms.UserControl
        Implements IExternGUIControl

        ''' <summary>
        ''' Starts as an empty array, so FunctionArguments gives an empty list rather than Nothing
        ''' for a panel built with the parameterless constructor.
        ''' </summary>
        Private m_FunctionArguments() As IFunctionArgument = New IFunctionArgument() {}
        Private m_AppEnvironment As IAppEnvironment = Nothing
        Private m_Translator As CJaldetoPrivateGUITranslator = Nothing

        Public Event CommTransactionsFinished()
        Public Event CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs)
        Public Event UpdateDataToExternalControlFinished()
        Public Event UpdateDataFromExternalControl(ByVal aControl As IExternGUIControl) Implements IExternGUIControl.UpdateDataFromExternalControl

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The array is kept as handed in. The translator gets the same environment, because it
        ''' reads its dictionary files below the environment's AppPath.
        ''' </summary>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            m_FunctionArguments = a_args
            m_AppEnvironment = a_env
            m_Translator = New CJaldetoPrivateGUITranslator(a_env)
        End Sub

        ''' <summary>
        ''' Exposes the array through IList, which an array implements. Its length is fixed, so Add
        ''' or Remove through this list throws.
        ''' </summary>
        Public ReadOnly Property FunctionArguments() As IList(Of IFunctionArgument)
            Get
                Return m_FunctionArguments
            End Get
        End Property

        Public ReadOnly Property AppEnvironment() As IAppEnvironment
            Get
                Return m_AppEnvironment
            End Get
        End Property

        Public ReadOnly Property Translator() As CJaldetoPrivateGUITranslator
            Get
                Return m_Translator
            End Get
        End Property

        ''' <summary>
        ''' The host's link to the device: the environment, where it implements the interface;
        ''' otherwise Nothing.
        ''' </summary>
        Public ReadOnly Property ICommunication() As Global.MIDETRA.DTM.PrivateFunctions.ICommunication
            Get
                ' Checked anew on each call. Where the environment doesn't also implement
                ' ICommunication, this gives Nothing, every transaction request below is dropped,
                ' and no CommTransactions event follows.
                Return TryCast(m_AppEnvironment, Global.MIDETRA.DTM.PrivateFunctions.ICommunication)
            End Get
        End Property

        Public Sub ReadFromDevice(ByVal a_arg As IFunctionArgument)
            ReadFromDevice(New IFunctionArgument() {a_arg})
        End Sub

        ''' <summary>
        ''' Passes Me as the client, so the host answers through this panel's CommunicationFinished.
        ''' All the given arguments go in one transaction and get one answer.
        ''' </summary>
        Public Sub ReadFromDevice(ByVal a_args() As IFunctionArgument)
            If Not IsNothing(ICommunication) Then ICommunication.readFromDevice(a_args, Me)
        End Sub

        ''' <summary>
        ''' Writes a single argument per call, so writing several arguments means several
        ''' transactions and several answers.
        ''' </summary>
        Public Sub WriteToDevice(ByVal a_arg As IFunctionArgument)
            If Not IsNothing(ICommunication) Then ICommunication.writeToDevice(New IFunctionArgument() {a_arg}, Me)
        End Sub

        ''' <summary>
        ''' Tells the host that the panel changed its arguments.
        ''' </summary>
        Public Sub RaiseUpdateDataEvent()
            RaiseEvent UpdateDataFromExternalControl(Me)
        End Sub

        Public Overridable Function Close() As Boolean Implements IExternGUIControl.Close
            Return True
        End Function

        Public Overridable Sub SetLanguage(ByVal a_lng As String) Implements IExternGUIControl.SetLanguage
            m_Translator.RunTranslation(a_lng)
        End Sub

        ''' <summary>
        ''' Raises UpdateDataToExternalControlFinished synchronously, so a derived panel refreshes
        ''' its controls from the arguments inside that handler.
        ''' </summary>
        Public Sub UpdateDataToExternalControl() Implements IExternGUIControl.UpdateDataToExternalControl
            RaiseEvent UpdateDataToExternalControlFinished()
        End Sub

        ''' <summary>
        ''' Splits the host's answer into two events. CommTransactionsFinished carries no arguments,
        ''' while the error event passes the answer on.
        ''' </summary>
        Public Sub CommunicationFinished(ByVal a_args As ICommunicationItemEventArgs) Implements IExternGUIControl.CommunicationFinished
            If a_args.ErrorOccured Then
                RaiseEvent CommTransactionsFinishedWithError(a_args)
            Else
                RaiseEvent CommTransactionsFinished()
            End If
        End Sub

    End Class

End Namespace
