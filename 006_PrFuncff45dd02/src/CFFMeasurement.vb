#Region " Namespace References "
Imports System.ComponentModel

Imports MIDETRA.DTM.PrivateFunctions

Imports JALDETO.GUI.Controls

Imports PrFunc_ff45dd02.GeneralUse

#End Region

#Region " Class COutputClass "

''' <summary>Summary description for CFFMeasurement.</summary>
''' <remarks></remarks>
''' <history>
'''		31.05.05	created
''' </history>
Public Class CFFMeasurement
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region " Variables, Properties, Enums "

    ''' <summary>Type of helper dta.</summary>
    Private Const C_UnitTableName As Integer = 0
    ''' <summary>
    ''' Positions in the function argument array. The caller must pass the arguments in this order;
    ''' high and low range are optional.
    ''' </summary>
    Private Const C_StatusTableName As Integer = 1
    Private Const C_OutValue As Integer = 2
    Private Const C_OutStatus As Integer = 3
    Private Const C_HighRange As Integer = 4
    Private Const C_LowRange As Integer = 5
    Private Const C_OutUnit As Integer = 6

    ''' <summary>Position of the unit: C_OutUnit, or C_HighRange where the ranges are left out.</summary>
    Private m_OutUnit As Integer = C_OutUnit

    ''' <summary>Value with the graph.</summary>
    Private m_ShowBarGraph As Boolean

    ''' <summary>TRUE = Connection is opened.</summary>
    Private m_IsConnectionOpened As Boolean

    ''' <summary>States of execution.</summary>
    Private m_State As eStates

    ''' <summary>States of execution.</summary>
    Private Enum eStates
        ''' <summary>
        ''' While the state is NoAction, both transaction-finished handlers ignore completions.
        ''' </summary>
        NoAction
        ReadMeasurement
    End Enum

#End Region

#Region " Contructors, Destructor, Init "

    ''' <summary>Public constructor.</summary>
    ''' <param name="a_args">Function arguments.</param>
    ''' <param name="a_env">Application environment.</param>
    ''' <remarks></remarks>
    ''' <history>	31.05.05	created</history>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)

        MyBase.New(a_args, a_env)

        InitializeComponent()

        ' Must come after InitializeComponent, because PrivateInit configures the controls created
        ' there.
        PrivateInit(a_args, a_env)

    End Sub


    ''' <summary>Public constructor.</summary>
    ''' <remarks></remarks>
    ''' <history>	31.05.05	created</history>
    Public Sub New()

        ' No arguments are bound here, so no values are shown and no device read is started.
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

#Region " Public Methods and Properties "

    ''' <summary>Close the private GUI.</summary>
    ''' <remarks></remarks>
    ''' <history>	05.08.05	created</history>
    Public Overrides Function Close() As Boolean

        'finish th reading process
        If (Me.cbxCyclicUpdate.Checked = True) Then cbxCyclicUpdate.Checked = False

        ' The box is unchecked first so that a pending completion does not start another read. The
        ' connection is then closed.
        Me.CloseConnection()

        Dispose(True)

        Return MyBase.Close()

    End Function

    ''' <summary>Set the language.</summary>
    ''' <param name="a_lng">Language to set.</param>
    ''' <remarks></remarks>
    ''' <history>	31.05.05	created</history>
    Public Overrides Sub SetLanguage(ByVal a_lng As String)

        Try
            MyBase.SetLanguage(a_lng)

            'set the language to the parametercontrols
            pcOutVal.SetLanguage(Me.Translator)
            cpOutStatus.SetLanguage(Me.Translator)
            cpHighRange.SetLanguage(Me.Translator)
            cpLowRange.SetLanguage(Me.Translator)

            With Me.Translator

                lblHeader.Text = "  " & .GetEntry("Measurement_Header")
                Me.cbxCyclicUpdate.Text = .GetEntry("cbx_CyclicUpdate")
                Me.lblDecimal.Text = .GetEntry("lbl_Decimal")

            End With 'Me.Translator

        Catch ex As Exception

            'show the exception
            CUtils.ShowException(System.Reflection.MethodBase.GetCurrentMethod(), ex, Me.AppEnvironment)

        End Try

    End Sub

#End Region

#Region " Private Methods and Properties "

    ''' <summary>Initializes the private init.</summary>
    ''' <param name="a_args">Function arguments.</param>
    ''' <param name="a_env">Application environment.</param>
    ''' <remarks></remarks>
    ''' <history>	31.05.05	created</history>
    Private Sub PrivateInit(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)


        'is the reading cyclic?
        cbxCyclicUpdate.Enabled = (Me.FunctionArguments(C_OutValue).CommunicationItem <> "")
        ' High and low range sit at indices 4 and 5, so the bar graph is only shown with more than
        ' five arguments.
        m_ShowBarGraph = (a_args.Length > 5)
        If Not m_ShowBarGraph Then m_OutUnit = C_HighRange

        'pcOutVal
        pcOutVal.AppEnv = a_env
        pcOutVal.FuncArg = a_args(C_OutValue)
        pcOutVal.Locked = True

        'cpOutputStatus
        cpOutStatus.AppEnv = a_env
        cpOutStatus.FuncArg = a_args(C_OutStatus)
        ' The status list comes from argument 1 and replaces the designer table name.
        cpOutStatus.Edit = a_args(C_StatusTableName).Value
        cpOutStatus.Locked = True

        'cpUnit
        cpUnit.AppEnv = a_env
        cpUnit.FuncArg = a_args(m_OutUnit)
        ' Hidden; it only turns the unit code into text through Proc in UpdateGUI.
        cpUnit.Visible = False
        cpUnit.Edit = a_args(C_UnitTableName).Value

        ' Without ranges, UpdateGUI and ReadMeasurement also skip the range arguments.
        If m_ShowBarGraph Then

            'cpHighRange
            cpHighRange.AppEnv = a_env
            cpHighRange.FuncArg = a_args(C_HighRange)
            cpHighRange.Locked = True

            'cpLowRange
            cpLowRange.AppEnv = a_env
            cpLowRange.FuncArg = a_args(C_LowRange)
            cpLowRange.Locked = True

        Else

            'do not show the value bar
            ValueBar.Visible = False
            cpHighRange.Visible = False
            cpLowRange.Visible = False

        End If

        'set the format string
        cmbDecimal.SelectedIndex = 3
        ' The index equals the number of decimals, because the items are "0" to "9" in order.
        ' Index 3 gives three decimals.
        SetFormatStringForFloatValues(cmbDecimal.SelectedIndex)

        'add dictionary file
        Translator.AddDictionaryFile("PrFunc_ff45dd02")

        Translator.AddDictionaryFile("DTMDataModel")

        'set language
        Me.SetLanguage(a_env.Language)

        ' The designer's unit texts are cleared; UpdateGUI sets the units.
        pcOutVal.Unit = ""
        cpHighRange.Unit = ""
        cpLowRange.Unit = ""

        'update the GUI
        UpdateGUI()

        'read the measurement
        If (Me.cbxCyclicUpdate.Enabled) Then ReadMeasurement() Else m_State = eStates.NoAction

    End Sub

    ''' <summary>Updates the GUI.</summary>
    ''' <remarks></remarks>
    ''' <history>	01.06.05	created</history>
    Private Sub UpdateGUI()

        ' The same data state is applied to every value shown below.
        Dim l_DataState As CParameterControl.e_DataState = CParameterControl.e_DataState.Valid
        Dim l_Unit As String

        Try
            cpUnit.IntValue = Me.FunctionArguments(m_OutUnit).IntValue
            l_Unit = cpUnit.Proc
        Catch ex As Exception
            ' A failed unit lookup does not stop the update; the values are shown with this
            ' placeholder unit.
            l_Unit = "#NDEF#"
        End Try

        'out value
        pcOutVal.DblValue = Me.FunctionArguments(C_OutValue).DoubleValue
        pcOutVal.Unit = l_Unit
        pcOutVal.DataState = l_DataState

        'cpOutStatus
        cpOutStatus.IntValue = Me.FunctionArguments(C_OutStatus).IntValue
        cpOutStatus.DataState = l_DataState

        If m_ShowBarGraph Then

            'high range
            cpHighRange.DblValue = Me.FunctionArguments(C_HighRange).DoubleValue
            cpHighRange.DataState = l_DataState
            cpHighRange.Unit = l_Unit

            'low range
            cpLowRange.DblValue = Me.FunctionArguments(C_LowRange).DoubleValue
            cpLowRange.DataState = l_DataState
            cpLowRange.Unit = l_Unit

            'value bar
            ValueBar.ScaleMax = Me.FunctionArguments(C_HighRange).DoubleValue
            ValueBar.ScaleMin = Me.FunctionArguments(C_LowRange).DoubleValue
            ValueBar.Value = Me.FunctionArguments(C_OutValue).DoubleValue

        End If

    End Sub

    ''' <summary>Sets the format string for the float values.</summary>
    ''' <param name="a_num">The number of digits after the . for floats presentation.</param>
    ''' <remarks></remarks>
    ''' <history>	03.06.05	created</history>
    Private Sub SetFormatStringForFloatValues(ByVal a_num As Integer)

        ' Example: a_num = 3 gives "%1.3lf".
        Dim l_format As String = "%1." & a_num.ToString & "lf"

        Me.pcOutVal.Edit = l_format
        Me.cpHighRange.Edit = l_format
        Me.cpLowRange.Edit = l_format

    End Sub

    ''' <summary>Opens the connection.</summary>
    ''' <param name="a_type">Type of validation.</param>
    ''' <returns>TRUE = Successfully opened, FALSE = error.</returns>
    ''' <remarks></remarks>
    ''' <history>	05.08.05	created</history>
    Private Function OpenConnection(ByVal a_type As TValidateType) As Boolean

        'is it opened
        If m_IsConnectionOpened Then Return False

        'does a communication interface exist?
        If (Not IsNothing(ICommunication)) Then m_IsConnectionOpened = ICommunication.openConnection(a_type)

        'return the value
        Return m_IsConnectionOpened

    End Function

    ''' <summary>Closes the connection.</summary>
    ''' <remarks></remarks>
    ''' <history>	05.08.05	created</history>
    Private Sub CloseConnection()

        'is it closed
        If Not m_IsConnectionOpened Then Exit Sub

        'does a communication interface exist?
        If (Not IsNothing(ICommunication)) Then ICommunication.closeConnection()

        ' Reset even when no communication interface exists, so the next OpenConnection can try
        ' again.
        m_IsConnectionOpened = False

    End Sub

    ''' <summary>Reads the measurement.</summary>
    ''' <remarks></remarks>
    ''' <history>	07.06.05	created</history>
    Private Sub ReadMeasurement()

        ' Three elements, indices 0 to 2. ReDim Preserve below grows this to five and keeps the
        ' first three.
        Dim l_RD(2) As IFunctionArgument

        'make the read data
        l_RD(0) = Me.FunctionArguments(C_OutValue)
        l_RD(1) = Me.FunctionArguments(C_OutStatus)
        l_RD(2) = Me.FunctionArguments(m_OutUnit)

        If m_ShowBarGraph Then

            'resize the array
            ReDim Preserve l_RD(4)

            'and add the additional arguments
            l_RD(3) = Me.FunctionArguments(C_LowRange)
            l_RD(4) = Me.FunctionArguments(C_HighRange)

        End If

        'read the data
        m_State = eStates.ReadMeasurement
        ' m_State must already be ReadMeasurement here, otherwise the finish handlers ignore the
        ' result.
        ReadFromDevice(l_RD)

    End Sub

#Region " Event Handlers "

    ''' <summary>Change of the cyclic update.</summary>
    ''' <param name="sender">Object invoced this method.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks></remarks>
    ''' <history>	05.08.05	created</history>
    Private Sub cbxCyclicUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCyclicUpdate.CheckedChanged

        'is the cyclic update active?
        If (cbxCyclicUpdate.Checked = True) Then

            'open the connection
            Me.OpenConnection(TValidateType.VALIDATE_TYPE_MANUAL)

            'read the measurement
            ReadMeasurement()

        End If

        'update the GUI
        UpdateGUI()

    End Sub

    ''' <summary>Change of the format.</summary>
    ''' <param name="sender">Object invoced this method.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks></remarks>
    ''' <history>	31.05.05	created</history>
    Private Sub cmbDecimal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDecimal.SelectedIndexChanged
        ' The index equals the number of decimals, since the items are "0" to "9".
        SetFormatStringForFloatValues(Me.cmbDecimal.SelectedIndex)
    End Sub

#Region " DTM Interface functions "

    ''' <summary>One transaction with the device finished successfully.</summary>
    ''' <remarks>The updates of the GUI will be done here.</remarks>
    ''' <history>	05.08.05	created</history>
    Private Sub OperationWithDevice_Success() Handles MyBase.CommTransactionsFinished

        'is it an operation with the device?
        If (m_State <> eStates.NoAction) Then

            'check the state
            If (Me.cbxCyclicUpdate.Checked) Then
                ' Each finished transaction starts the next read with the connection left open.
                ' The loop only ends when the box is unchecked or a transaction fails.
                ReadMeasurement()
            Else
                'close the connection
                Me.CloseConnection()
                ' Later completions are ignored from now on.
                m_State = eStates.NoAction
            End If

            'update the GUI
            UpdateGUI()

        End If

    End Sub

    ''' <summary>One transaction with the device finished with error.</summary>
    ''' <param name="a_args">Empty structure.</param>
    ''' <remarks></remarks>
    ''' <history>	05.08.05	created</history>
    Private Sub OperationWithDevice_Error(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        'is there a operation with the device?
        If (m_State <> eStates.NoAction) Then

            'yes - stop it
            m_State = eStates.NoAction

            'close the connection
            Me.CloseConnection()

            'uncheck the cyclic
            cbxCyclicUpdate.Checked = False

        End If

    End Sub

    ''' <summary>Data to the external control were updated.</summary>
    ''' <history>	08.08.05	created</history>
    Private Sub DataToExternalControlUpdated() Handles MyBase.UpdateDataToExternalControlFinished
        'is the reading cyclic?
        cbxCyclicUpdate.Enabled = (Me.FunctionArguments(C_OutValue).CommunicationItem <> "")
        ' Index 2 is the output value. If it loses its communication item, unchecking the box ends
        ' the cyclic loop at the next completion.
        If Not cbxCyclicUpdate.Enabled Then cbxCyclicUpdate.Checked = False
    End Sub

#End Region

#End Region

#End Region

End Class 'CFFMeasurement
#End Region
