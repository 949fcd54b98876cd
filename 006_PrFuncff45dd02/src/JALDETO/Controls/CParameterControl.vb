Imports MIDETRA.DTM.PrivateFunctions
Imports PrFunc_ff45dd02.GeneralUse

Namespace Global.JALDETO.GUI.Controls

    ''' <summary>
    ''' One parameter in one line: its caption, its value and its unit. A FLOAT shows DblValue times
    ''' Conversion in the printf-style format in Edit (e.g. "%1.3lf"); a LIST shows the text that
    ''' the value list named in Edit gives IntValue; a CBList offers that list for the user to
    ''' choose from, unless Locked. The splitter positions count in characters: the caption's width
    ''' and the unit's width.
    ''' </summary>
    Public Class CParameterControl
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' FLOAT and LIST show their text in the read-only text box; only CBList swaps in the combo
        ''' box.
        ''' </summary>
        Public Enum e_ParamType
            FLOAT
            LIST
            CBList
        End Enum

        Public Enum e_DataState
            ''' <summary>The value is the one the program set.</summary>
            Valid = -1
            ''' <summary>The user chose the value and it is not yet taken over.</summary>
            Changed = 0
        End Enum

        ''' <summary>
        ''' Raised only from a committed combo selection, after IntValue and DataState are already
        ''' updated, so a handler reads the new value.
        ''' </summary>
        Public Event DataChangedByUser(ByVal Sender As CParameterControl)

        Private m_lblCaption As New Label
        Private m_tbxValue As New TextBox
        ''' <summary>
        ''' Declared WithEvents so the handler below catches SelectionChangeCommitted. That event
        ''' fires for the user's choice, not when ShowValue sets SelectedIndex.
        ''' </summary>
        Private WithEvents m_cmbValue As New ComboBox
        Private m_lblUnit As New Label

        Private m_ControlType As e_ParamType = e_ParamType.FLOAT
        Private m_Caption As String = ""
        Private m_Edit As String = ""
        Private m_Conversion As Double = 1
        ''' <summary>
        ''' Widths are in characters and become pixels in OnLayout at half the font height each,
        ''' e.g. 20 with a 16-pixel font gives 160 pixels.
        ''' </summary>
        Private m_Splitter1Pos As Integer = 20
        Private m_Splitter2Pos As Integer = 10
        Private m_DblValue As Double = 0
        Private m_IntValue As Integer = 0
        Private m_DataState As e_DataState = e_DataState.Valid
        ''' <summary>The value list named in Edit, read on first use: value in column 0, name in column 1.</summary>
        Private m_ValueList(,) As String = Nothing
        Private m_Translator As CJaldetoPrivateGUITranslator = Nothing
        Private m_AppEnv As IAppEnvironment = Nothing
        Private m_FuncArg As IFunctionArgument = Nothing

        ''' <summary>
        ''' The text box is always read-only, with a Window back colour so it doesn't look greyed.
        ''' The combo is a drop-down list, so only list entries can be chosen, and it starts hidden
        ''' to match the default FLOAT type.
        ''' </summary>
        Public Sub New()
            m_lblCaption.TextAlign = ContentAlignment.MiddleLeft
            m_lblUnit.TextAlign = ContentAlignment.MiddleLeft
            m_tbxValue.ReadOnly = True
            m_tbxValue.BackColor = SystemColors.Window
            m_cmbValue.DropDownStyle = ComboBoxStyle.DropDownList
            m_cmbValue.Visible = False
            Controls.AddRange(New Control() {m_lblCaption, m_tbxValue, m_cmbValue, m_lblUnit})
        End Sub

#Region " Properties "

        Public Property ControlType() As e_ParamType
            Get
                Return m_ControlType
            End Get
            Set(ByVal value As e_ParamType)
                ' Switching the type doesn't redraw the value; the next IntValue, DblValue, Edit
                ' or SetLanguage call fills the visible control.
                m_ControlType = value
                m_tbxValue.Visible = (value <> e_ParamType.CBList)
                m_cmbValue.Visible = (value = e_ParamType.CBList)
            End Set
        End Property

        Public Property Edit() As String
            Get
                Return m_Edit
            End Get
            Set(ByVal value As String)
                m_Edit = value
                ' A new Edit names another value list, so the cached list and the combo's entries
                ' are dropped and rebuilt by the next ShowValue. A FLOAT is redrawn at once,
                ' because Edit also holds its number format.
                m_ValueList = Nothing
                m_cmbValue.Items.Clear()
                If m_ControlType = e_ParamType.FLOAT Then ShowValue()
            End Set
        End Property

        Public Property Conversion() As Double
            Get
                Return m_Conversion
            End Get
            Set(ByVal value As Double)
                ' Doesn't redraw; a new factor shows only after the next DblValue or Edit is set.
                m_Conversion = value
            End Set
        End Property

        Public Property Caption() As String
            Get
                Return m_Caption
            End Get
            Set(ByVal value As String)
                m_Caption = value
                m_lblCaption.Text = value
            End Set
        End Property

        Public Property Unit() As String
            Get
                Return m_lblUnit.Text
            End Get
            Set(ByVal value As String)
                m_lblUnit.Text = value
            End Set
        End Property

        Public Property Splitter1Pos() As Integer
            Get
                Return m_Splitter1Pos
            End Get
            Set(ByVal value As Integer)
                m_Splitter1Pos = value
                PerformLayout()
            End Set
        End Property

        Public Property Splitter2Pos() As Integer
            Get
                Return m_Splitter2Pos
            End Get
            Set(ByVal value As Integer)
                m_Splitter2Pos = value
                PerformLayout()
            End Set
        End Property

        Public Property StringLength() As Integer
            Get
                Return m_tbxValue.MaxLength
            End Get
            Set(ByVal value As Integer)
                m_tbxValue.MaxLength = value
            End Set
        End Property

        ''' <summary>A locked CBList can't be chosen from; FLOAT and LIST values are only shown.</summary>
        Public Property Locked() As Boolean
            Get
                ' The lock lives only in the combo's Enabled, so it survives type changes and
                ' leaves the text box, read-only anyway, untouched.
                Return Not m_cmbValue.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_cmbValue.Enabled = Not value
            End Set
        End Property

        ''' <summary>The environment whose AppPath holds the value lists.</summary>
        Public Property AppEnv() As IAppEnvironment
            Get
                Return m_AppEnv
            End Get
            Set(ByVal value As IAppEnvironment)
                m_AppEnv = value
                ' The value list is looked up through this environment, so a new one invalidates
                ' the cached list.
                m_ValueList = Nothing
            End Set
        End Property

        ''' <summary>The argument the control stands for; its value is set through IntValue or DblValue.</summary>
        Public Property FuncArg() As IFunctionArgument
            Get
                Return m_FuncArg
            End Get
            Set(ByVal value As IFunctionArgument)
                ' Only stored; the control itself neither reads nor writes the argument.
                m_FuncArg = value
            End Set
        End Property

        Public Property IntValue() As Integer
            Get
                Return m_IntValue
            End Get
            Set(ByVal value As Integer)
                m_IntValue = value
                ShowValue()
            End Set
        End Property

        Public Property DblValue() As Double
            Get
                Return m_DblValue
            End Get
            Set(ByVal value As Double)
                m_DblValue = value
                ShowValue()
            End Set
        End Property

        Public Property DataState() As e_DataState
            Get
                Return m_DataState
            End Get
            Set(ByVal value As e_DataState)
                m_DataState = value
                ' Changed shows light yellow on both the text box and the combo, marking values
                ' still waiting to be taken over. Every other state restores the window colour.
                Dim l_Color As Color = SystemColors.Window
                If value = e_DataState.Changed Then l_Color = Color.LightYellow
                m_tbxValue.BackColor = l_Color
                m_cmbValue.BackColor = l_Color
            End Set
        End Property

        ''' <summary>
        ''' The value list's text for IntValue, translated where it is a "$" key; a value the list
        ''' lacks gives the number itself.
        ''' </summary>
        Public ReadOnly Property Proc() As String
            Get
                ' Loads the value list on first use. E.g. with rows ("0","Off") and
                ' ("1","$txt_On"), IntValue 1 gives the translation of txt_On and IntValue 7 gives
                ' "7".
                Dim l_Row As Integer = ValueRow()
                If l_Row < 0 Then Return m_IntValue.ToString
                Return ListText(l_Row)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Translates the caption and the list texts.
        ''' </summary>
        Public Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator)
            m_Translator = a_translator
            ' Translates from the stored untranslated m_Caption, so repeated language switches
            ' never translate an already translated text. An unknown key shows as given.
            m_lblCaption.Text = a_translator.GetEntry(m_Caption)
            ' Clearing forces ShowValue to refill the combo with texts in the new language. A
            ' FLOAT needs no refill, because its text holds only a number.
            m_cmbValue.Items.Clear()
            If m_ControlType <> e_ParamType.FLOAT Then ShowValue()
        End Sub

        Private Function ValueList() As String(,)
            If IsNothing(m_ValueList) Then
                ' Cached until Edit or AppEnv changes. CUtils builds it from the list named in
                ' Edit, taking its Value and Name fields.
                m_ValueList = CUtils.ValueListToArray(CUtils.GetValueList(m_Edit, "Value", "Name", m_AppEnv))
            End If
            Return m_ValueList
        End Function

        ''' <summary>The row of the value list that holds IntValue, -1 where none.</summary>
        Private Function ValueRow() As Integer
            Dim l_List(,) As String = ValueList()
            For l_Row As Integer = 0 To l_List.GetLength(0) - 1
                ' Compares text against the decimal form of IntValue, so a list value such as "01"
                ' doesn't match 1.
                If l_List(l_Row, 0) = m_IntValue.ToString Then Return l_Row
            Next
            Return -1
        End Function

        Private Function ListText(ByVal a_Row As Integer) As String
            ' Reads the cache directly, so ValueList must have run first. Both callers get here
            ' only after ValueRow or ValueList.
            Dim l_Name As String = m_ValueList(a_Row, 1)
            ' A leading "$" marks a dictionary key. Until SetLanguage has supplied a translator,
            ' the raw text is shown, "$" included.
            If l_Name.StartsWith("$") AndAlso Not IsNothing(m_Translator) Then Return m_Translator.GetEntry(l_Name.Remove(0, 1))
            Return l_Name
        End Function

        Private Sub ShowValue()
            Select Case m_ControlType
                Case e_ParamType.FLOAT
                    ' Takes the precision from a printf-style format: "%1.3lf" yields group "3",
                    ' so the value prints with F3; e.g. DblValue 0.5 with Conversion 1000 shows
                    ' "500.000". Without a match, the default ToString is used.
                    Dim l_Match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(m_Edit, "%\d*\.(\d+)l?f")
                    If l_Match.Success Then
                        m_tbxValue.Text = (m_DblValue * m_Conversion).ToString("F" & l_Match.Groups(1).Value)
                    Else
                        m_tbxValue.Text = (m_DblValue * m_Conversion).ToString()
                    End If
                Case e_ParamType.LIST
                    ' Without an environment the list can't be found, so the shown text is left as
                    ' it was.
                    If IsNothing(m_AppEnv) Then Exit Sub
                    m_tbxValue.Text = Proc
                Case e_ParamType.CBList
                    If IsNothing(m_AppEnv) Then Exit Sub
                    ' Filled once per list and language, since Edit and SetLanguage clear it;
                    ' later calls only move the selection.
                    If m_cmbValue.Items.Count = 0 Then
                        For l_Row As Integer = 0 To ValueList.GetLength(0) - 1
                            m_cmbValue.Items.Add(ListText(l_Row))
                        Next
                    End If
                    ' Gives -1 where IntValue isn't in the list, which clears the selection.
                    m_cmbValue.SelectedIndex = ValueRow()
            End Select
        End Sub

        Private Sub cmbValue_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles m_cmbValue.SelectionChangeCommitted
            If m_cmbValue.SelectedIndex < 0 Then Exit Sub
            ' Combo rows match list rows one to one, because the combo was filled in list order,
            ' so the chosen index reads the value from the same row.
            m_IntValue = Integer.Parse(m_ValueList(m_cmbValue.SelectedIndex, 0))
            DataState = e_DataState.Changed
            RaiseEvent DataChangedByUser(Me)
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ' Takes a character's width as half the font height.
            Dim l_CharWidth As Integer = Font.Height \ 2
            ' The caption takes its width first, then the unit takes from what remains, each
            ' capped at the space left; the value gets the rest. E.g. width 300, font height 16,
            ' splitters 20 and 10: caption 160, unit 80, value 60.
            Dim l_CaptionWidth As Integer = Math.Min(Width, m_Splitter1Pos * l_CharWidth)
            Dim l_UnitWidth As Integer = Math.Min(Width - l_CaptionWidth, m_Splitter2Pos * l_CharWidth)
            m_lblCaption.SetBounds(0, 0, l_CaptionWidth, Height)
            m_tbxValue.SetBounds(l_CaptionWidth, 0, Width - l_CaptionWidth - l_UnitWidth, Height)
            m_cmbValue.SetBounds(l_CaptionWidth, 0, Width - l_CaptionWidth - l_UnitWidth, Height)
            m_lblUnit.SetBounds(Width - l_UnitWidth, 0, l_UnitWidth, Height)
        End Sub

    End Class

End Namespace
