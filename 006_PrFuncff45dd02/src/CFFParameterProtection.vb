' Shows a device's access-protection bits in a grid and lets the user write either a write-locking
' value or a service password, with the panel chosen by the mode argument. PrivateInit builds the
' grid from a value-list table and fills it from the function arguments. If the access-protection
' argument has a communication item, PrivateInit also starts a device read. Each button sets
' m_State and m_SubState and then starts a read, so the state must be in place before that read.
' Every finished transaction calls OperationWithDevice_Success, which moves through read, write
' and read again, while any error resets the state and re-enables the panels.
Imports System.Reflection
Imports PrFunc_ff45dd02.GeneralUse.CUtils
Imports JALDETO.GUI.Controls

Public Class CFFParameterProtection
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm


#Region "Members"
    ''' <summary>
    ''' Taken from the ModeOfControl argument; selects which of the two panels is visible.
    ''' </summary>
    Private Enum e_ModeOfControl As Integer
        WriteLockingMode = 0
        PasswordMode
    End Enum
    ''' <summary>
    ''' The sequence the completion handler is driving; with NoAction, completion events change
    ''' nothing.
    ''' </summary>
    Private Enum e_State As Integer
        NoAction = 0
        InitialReadingAccessProtection
        WritingWriteLocking
        WritingPassword
    End Enum
    ''' <summary>
    ''' Step inside a write sequence: read access protection, write the value, then read access
    ''' protection again to report the outcome.
    ''' </summary>
    Private Enum e_SubState As Integer
        Reading_1 = 0
        Writing
        Reading_2
    End Enum
    ''' <summary>
    ''' One grid row: BitPos holds a single-bit mask rather than a bit index, and Name holds the
    ''' dictionary key for the row label.
    ''' </summary>
    Public Structure T_BitInfo
        Dim BitPos As Long
        Dim Name As String
    End Structure
    Private Const C_ProductionPassword As Integer = 53101
    ''' <summary>
    ''' Used as a mask ANDed with the access-protection value; when it is set, password writes are
    ''' refused and the write-locking message says activated.
    ''' </summary>
    Private Const C_WriteLockBitNo As Integer = &H80
    ''' <summary>
    ''' Mask ANDed with the access-protection value read after a password write to choose the
    ''' activated or deactivated message.
    ''' </summary>
    Private Const C_PasswordBitNo As Integer = &H20

    ''' <summary>
    ''' Indexes into the function-argument array, so the argument order must match these values.
    ''' </summary>
    Private Const C_ModeOfControl As Integer = 0
    Private Const C_AccessProtection As Integer = 1
    Private Const C_AccessProtectionTable As Integer = 2
    Private Const C_WriteLocking As Integer = 3
    Private Const C_WriteLockingTable As Integer = 4
    Private Const C_Password As Integer = 5

    ''' <summary>
    ''' Filled by InitFlexGrid; element i describes grid row i, and its length equals the grid row
    ''' count.
    ''' </summary>
    Private m_AccessProtectionInfo() As T_BitInfo

    Private m_State As e_State
    Private m_SubState As e_SubState

    Private m_Mode As e_ModeOfControl

    ''' <summary>
    ''' Set only after the grid and dictionaries are ready, so prmWriteLocking_Changed does nothing
    ''' during setup.
    ''' </summary>
    Private m_ControlInitialized As Boolean = False

    ''' <summary>
    ''' Lets OpenConnection skip a second open, and lets CloseConnection close only a connection
    ''' this control opened.
    ''' </summary>
    Private m_IsConnectionOpened As Boolean
    Private m_InitialValueFactoryReset As Integer
#End Region

#Region "ctor"
    ''' <summary>
    ''' The designer call must run first so the controls exist before PrivateInit configures them.
    ''' </summary>
    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        PrivateInit(a_args, a_env)
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Designer constructor: it receives no arguments, so PrivateInit is not run and
    ''' m_AccessProtectionInfo stays unset.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für die Erstellung der Komponente erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The connection is closed before Dispose so an open device link is released.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        CloseConnection()
        Dispose()
        Return MyBase.Close
    End Function

    ''' <summary>
    ''' Row labels come from m_AccessProtectionInfo, so InitFlexGrid must have filled it;
    ''' PrivateInit calls this only after building the grid.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_lng As String)
        Try
            MyBase.SetLanguage(a_lng)
            prmWriteLocking.SetLanguage(Translator)

            Dim row As Integer
            Dim dic As JALDETO.GUI.CJaldetoPrivateGUITranslator = Translator
            lblHeader.Text = "  " & dic.GetEntry("ParameterProtection_Header")

            For row = 0 To m_AccessProtectionInfo.Length - 1
                FG_Acc(row, 0) = dic.GetEntry(m_AccessProtectionInfo(row).Name)
            Next

            btnWriteLocking.Text = Translator.GetEntry("btn_Write")
            ' Both buttons use the same caption key.
            btnPassword.Text = Translator.GetEntry("btn_Write")

            lblAccessProtection.Text = dic.GetEntry("lbl_AccessProtection")
            lblPassword.Text = dic.GetEntry("lbl_Password")

            dic = Nothing
        Catch ex As Exception
            GeneralUse.CUtils.ShowException(System.Reflection.MethodInfo.GetCurrentMethod, ex, Me.AppEnvironment)
        End Try
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Order matters: the grid is built before SetLanguage labels its rows and before UpdateGUI
    ''' fills column 1, and m_State is set before the read so the completion handler treats it as
    ''' the initial read.
    ''' </summary>
    Private Sub PrivateInit(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        With Me.prmWriteLocking
            .AppEnv = a_env
            .FuncArg = a_args(C_WriteLocking)
            .Edit = a_args(C_WriteLockingTable).Value
        End With

        m_Mode = CType(Me.FunctionArguments.Item(C_ModeOfControl).IntValue, e_ModeOfControl)
        pnlServicePassword.Visible = (m_Mode = e_ModeOfControl.PasswordMode)
        pnlWriteLocking.Visible = (m_Mode = e_ModeOfControl.WriteLockingMode)
        ' Both panels share one position; only the one for the current mode is visible.
        pnlWriteLocking.Top = pnlServicePassword.Top

        InitFlexGrid(FG_Acc, a_args(C_AccessProtectionTable).Value, m_AccessProtectionInfo, a_env)


        Me.Translator.AddDictionaryFile("PrFunc_ff45dd02")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        m_ControlInitialized = True
        SetLanguage(a_env.Language)

        UpdateGUI()

        ' Without a communication item there is nothing to read, so the grid keeps the argument
        ' values.
        If Not Me.FunctionArguments.Item(C_AccessProtection).CommunicationItem = "" Then
            'read from device, else do nothing
            m_State = e_State.InitialReadingAccessProtection
            Read_AccessProtection()
        Else
            m_State = e_State.NoAction
        End If

    End Sub

    Private Sub SetControlsEnabled(ByVal a_ena As Boolean)
        pnlServicePassword.Enabled = a_ena
        pnlWriteLocking.Enabled = a_ena
    End Sub

    ''' <summary>
    ''' Reads name/value pairs from the table, gives the grid one row per pair, and fills a_Acc with
    ''' each row's name and single-bit mask; column 1 gets the Control background colour.
    ''' </summary>
    Private Sub InitFlexGrid(ByVal a_fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal a_TableName As String, _
                             ByRef a_Acc() As T_BitInfo, _
                             ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        Dim sl As String
        Dim sa(,) As String
        Dim rowCount As Integer
        Dim cr As C1.Win.C1FlexGrid.CellRange
        Dim row As Integer
        Dim cs As C1.Win.C1FlexGrid.CellStyle

        sl = GeneralUse.CUtils.GetValueList(a_TableName, "Value", "Name", a_env)
        sa = GeneralUse.CUtils.ValueListToArray(sl)
        ' Length counts every element of the two-column array, so 6 elements give 3 rows.
        rowCount = sa.Length \ 2  'use integer division
        ' An empty list gives rowCount 0, so a_Acc becomes an empty array and the grid has no
        ' rows.
        ReDim a_Acc(rowCount - 1)

        a_fg.Rows.Count = rowCount
        cr = a_fg.GetCellRange(0, 1, a_fg.Rows.Count - 1, 1)
        cs = a_fg.Styles.Add("Gray", a_fg.GetCellStyle(1, 1))
        cs.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        cr.Style = cs
        For row = 0 To rowCount - 1
            a_Acc(row).Name = sa(row, 1).Replace("$", "")   'remove the $ in front of the name
            ' Column 0 holds a bit index; "7" becomes 1 << 7 = &H80.
            a_Acc(row).BitPos = 1L << CInt(sa(row, 0))
        Next
    End Sub

    ''' <summary>
    ''' Copies argument values into the controls; each grid cell gets the access value ANDed with
    ''' that row's mask, e.g. access &amp;HA0 with mask &amp;H20 gives 32, and 0 means the bit is
    ''' clear.
    ''' </summary>
    Private Sub UpdateGUI()
        Dim access As Integer
        Dim row As Integer
        Dim bitMask As Long
        prmWriteLocking.IntValue = Me.FunctionArguments.Item(C_WriteLocking).IntValue
        prmWriteLocking.DataState = CParameterControl.e_DataState.Valid
        access = Me.FunctionArguments.Item(C_AccessProtection).IntValue
        For row = 0 To m_AccessProtectionInfo.Length - 1
            bitMask = m_AccessProtectionInfo(row).BitPos
            FG_Acc(row, 1) = (access And bitMask)
        Next
    End Sub

    ''' <summary>
    ''' Returns False when the connection is already open or when there is no communication object,
    ''' so the flag, not this result, tells whether a connection exists.
    ''' </summary>
    Private Function OpenConnection(ByVal a_type As MIDETRA.DTM.PrivateFunctions.TValidateType) As Boolean
        If m_IsConnectionOpened Then Return False
        If Not IsNothing(Me.ICommunication) Then
            m_IsConnectionOpened = Me.ICommunication.openConnection(a_type)
        End If
        Return m_IsConnectionOpened
    End Function

    Private Sub CloseConnection()
        If m_IsConnectionOpened Then
            If Not IsNothing(Me.ICommunication) Then
                Me.ICommunication.closeConnection()
            End If
            m_IsConnectionOpened = False
        End If
    End Sub

    ''' <summary>
    ''' The read's outcome arrives later through CommTransactionsFinished or
    ''' CommTransactionsFinishedWithError; the success path leaves the connection open.
    ''' </summary>
    Private Sub Read_AccessProtection()
        If Not m_IsConnectionOpened Then
            OpenConnection(MIDETRA.DTM.PrivateFunctions.TValidateType.DEVICE_TO_RAM)
        End If

        Me.ReadFromDevice(Me.FunctionArguments(C_AccessProtection))
    End Sub

#End Region


#Region "Events"
    ''' <summary>
    ''' The value column keeps 100 pixels and the name column takes the rest; a grid of 100 pixels
    ''' or narrower is left unchanged.
    ''' </summary>
    Private Sub FlexGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles FG_Acc.Resize
        Dim FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        With FlexGrid
            If .Width > 100 Then
                .Cols(0).Width = .Width - 100
            End If
        End With
    End Sub


    ''' <summary>
    ''' Marks the user's edit as valid; the value reaches the argument only when the button is
    ''' clicked.
    ''' </summary>
    Private Sub prmWriteLocking_Changed(ByVal Sender As JALDETO.GUI.Controls.CParameterControl) Handles prmWriteLocking.DataChangedByUser
        If Me.m_ControlInitialized Then
            prmWriteLocking.DataState = CParameterControl.e_DataState.Valid
        End If
    End Sub

    ''' <summary>
    ''' The panels stay disabled until the sequence ends, and the control's value is copied into the
    ''' argument that WriteToDevice later sends; the sequence starts with a read.
    ''' </summary>
    Private Sub btnWriteLocking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteLocking.Click
        SetControlsEnabled(False)
        m_State = e_State.WritingWriteLocking
        m_SubState = e_SubState.Reading_1
        FunctionArguments(C_WriteLocking).IntValue = prmWriteLocking.IntValue

        Read_AccessProtection()
    End Sub

    ''' <summary>
    ''' Password sequence: the first read checks write locking before anything is written.
    ''' </summary>
    Private Sub btnPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPassword.Click
        SetControlsEnabled(False)
        m_State = e_State.WritingPassword
        m_SubState = e_SubState.Reading_1

        'read password from textbox
        Dim password As Integer
        Try
            ' MaxLength 5 keeps any digit entry within Integer range.
            password = Integer.Parse(tbx_ServicePasword.Text)
        Catch ex As Exception
            ' Empty or non-numeric text writes nothing; the user is asked to correct it.
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_PleaseCorrect"), lblHeader.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            m_State = e_State.NoAction
            SetControlsEnabled(True)
            Exit Sub
        End Try
        ' The argument keeps this password until the final read resets it to 0.
        FunctionArguments(C_Password).IntValue = password

        'clear passwordfield
        tbx_ServicePasword.Value = ""

        ' The result of this read decides whether the password may be written.
        Read_AccessProtection()

    End Sub

    ''' <summary>
    ''' Runs once per finished transaction and advances the active sequence by one step.
    ''' </summary>
    Private Sub OperationWithDevice_Success() Handles MyBase.CommTransactionsFinished
        ' Static, so the value captured in the Reading_1 step is still available when the final
        ' step compares it.
        Static initialAccess As Integer
        Dim msg As String = ""  'message for success
        Dim done As Boolean = False
        Dim access As Integer

        Select Case m_State
            ' The initial read only needs the shared completion: refresh and re-enable.
            Case e_State.InitialReadingAccessProtection
                done = True
            Case e_State.WritingWriteLocking
                Select Case m_SubState
                    Case e_SubState.Reading_1
                        'backup AccessProtection
                        initialAccess = FunctionArguments(C_AccessProtection).IntValue
                        ' The next completion will belong to the write.
                        m_SubState = e_SubState.Writing
                        Me.WriteToDevice(FunctionArguments(C_WriteLocking))
                    Case e_SubState.Writing
                        m_SubState = e_SubState.Reading_2
                        Read_AccessProtection()
                    ' The value read back now reflects the device state after the write.
                    Case e_SubState.Reading_2
                        access = FunctionArguments(C_AccessProtection).IntValue
                        'check access and create msg
                        If (access And C_WriteLockBitNo) <> 0 Then
                            msg = "msg_WriteLocking_Activated"
                        Else
                            msg = "msg_WriteLocking_Deactivated"
                        End If
                        done = True
                End Select

            Case e_State.WritingPassword
                Select Case m_SubState
                    Case e_SubState.Reading_1
                        initialAccess = FunctionArguments(C_AccessProtection).IntValue
                        ' With write locking active the password cannot be written, so the
                        ' sequence ends without a write.
                        If (initialAccess And C_WriteLockBitNo) <> 0 Then
                            'the writelocking is active and the access to password is locked so
                            'show abort msg
                            AppEnvironment.ShowMessage(Translator.GetEntry("msg_WritingIsImpossible"), lblHeader.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            ' msg stays empty, so only the abort message is shown.
                            done = True
                        Else
                            m_SubState = e_SubState.Writing
                            Me.WriteToDevice(FunctionArguments(C_Password))
                        End If
                    Case e_SubState.Writing
                        m_SubState = e_SubState.Reading_2
                        Read_AccessProtection()
                    Case e_SubState.Reading_2
                        access = FunctionArguments(C_AccessProtection).IntValue
                        'check password protection and create msg if finished successfuly
                        If (access And C_PasswordBitNo) <> 0 Then
                            msg = "msg_Password_Activated"
                        Else
                            msg = "msg_Password_Deactivated"
                        End If
                        'reset password after writing, otherwise the old password could be written again
                        FunctionArguments(C_Password).IntValue = 0
                        done = True
                End Select
        End Select

        ' Shared ending for every sequence: re-enable the panels, show the current values and
        ' notify listeners.
        If done Then
            m_State = e_State.NoAction
            SetControlsEnabled(True)
            UpdateGUI()
            RaiseUpdateDataEvent()
        End If

        ' The result message appears only if the access value changed between the first and last
        ' read; e.g. &H80 before and &H80 after shows nothing. The initial read sets no message.
        If msg <> "" AndAlso
           Not initialAccess = FunctionArguments(C_AccessProtection).IntValue Then
            AppEnvironment.ShowMessage(Translator.GetEntry(msg), lblHeader.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' Any transaction error aborts the active sequence, and closing the connection makes the next
    ''' read reopen it.
    ''' </summary>
    Private Sub OperationWithDevice_Error(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        Select Case m_State
            Case e_State.InitialReadingAccessProtection, e_State.WritingWriteLocking, e_State.WritingPassword
                CloseConnection()
                m_State = e_State.NoAction
                SetControlsEnabled(True)
        End Select
    End Sub

    ''' <summary>
    ''' The panels are enabled only when the access-protection argument is linked to a communication
    ''' item.
    ''' </summary>
    Private Sub DataToExternalControlUpdated() Handles Me.UpdateDataToExternalControlFinished
        SetControlsEnabled(Not Me.FunctionArguments(C_AccessProtection).CommunicationItem = "")
    End Sub

#End Region
End Class
