<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CFFParameterProtection
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblHeader = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.FG_Acc = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblAccessProtection = New System.Windows.Forms.Label
        Me.pnlServicePassword = New System.Windows.Forms.Panel
        Me.btnPassword = New System.Windows.Forms.Button
        Me.tbx_ServicePasword = New C1.Win.C1Input.C1TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.pnlWriteLocking = New System.Windows.Forms.Panel
        Me.prmWriteLocking = New JALDETO.GUI.Controls.CParameterControl
        Me.btnWriteLocking = New System.Windows.Forms.Button
        CType(Me.FG_Acc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlServicePassword.SuspendLayout()
        CType(Me.tbx_ServicePasword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlWriteLocking.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.lblHeader.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(0, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(676, 32)
        Me.lblHeader.TabIndex = 17
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 368)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(676, 80)
        Me.Label2.TabIndex = 18
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FG_Acc
        '
        Me.FG_Acc.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:300;AllowSorting:False;AllowDragging:False;AllowMe" & _
            "rging:True;AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:40;AllowSorting:False;AllowDragging:False;AllowResiz" & _
            "ing:False;AllowMerging:True;AllowEditing:False;Style:""DataType:System.Boolean;T" & _
            "extAlign:LeftCenter;ImageAlign:CenterCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.FG_Acc.ExtendLastCol = True
        Me.FG_Acc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FG_Acc.Location = New System.Drawing.Point(226, 56)
        Me.FG_Acc.Name = "FG_Acc"
        Me.FG_Acc.Rows.Count = 6
        Me.FG_Acc.Rows.DefaultSize = 18
        Me.FG_Acc.Rows.Fixed = 0
        Me.FG_Acc.Size = New System.Drawing.Size(364, 112)
        Me.FG_Acc.StyleInfo = "Normal{Font:Arial, 9pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;BackgroundImageLayout:Hide;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewRow{}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "SelectedColumnHeader{}" & Global.Microsoft.VisualBasic.ChrW(9) & "SelectedRowHeader{}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.FG_Acc.TabIndex = 20
        '
        'lblAccessProtection
        '
        Me.lblAccessProtection.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblAccessProtection.Location = New System.Drawing.Point(21, 97)
        Me.lblAccessProtection.Name = "lblAccessProtection"
        Me.lblAccessProtection.Size = New System.Drawing.Size(176, 16)
        Me.lblAccessProtection.TabIndex = 23
        Me.lblAccessProtection.Text = "Access Protection"
        '
        'pnlServicePassword
        '
        Me.pnlServicePassword.Controls.Add(Me.btnPassword)
        Me.pnlServicePassword.Controls.Add(Me.tbx_ServicePasword)
        Me.pnlServicePassword.Controls.Add(Me.lblPassword)
        Me.pnlServicePassword.Enabled = False
        Me.pnlServicePassword.Location = New System.Drawing.Point(21, 173)
        Me.pnlServicePassword.Name = "pnlServicePassword"
        Me.pnlServicePassword.Size = New System.Drawing.Size(584, 99)
        Me.pnlServicePassword.TabIndex = 27
        '
        'btnPassword
        '
        Me.btnPassword.BackColor = System.Drawing.SystemColors.Control
        Me.btnPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPassword.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPassword.Location = New System.Drawing.Point(205, 51)
        Me.btnPassword.Name = "btnPassword"
        Me.btnPassword.Size = New System.Drawing.Size(364, 21)
        Me.btnPassword.TabIndex = 29
        Me.btnPassword.Text = "Write"
        '
        'tbx_ServicePasword
        '
        Me.tbx_ServicePasword.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbx_ServicePasword.Location = New System.Drawing.Point(205, 25)
        Me.tbx_ServicePasword.MaxLength = 5
        Me.tbx_ServicePasword.Name = "tbx_ServicePasword"
        Me.tbx_ServicePasword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbx_ServicePasword.Size = New System.Drawing.Size(364, 21)
        Me.tbx_ServicePasword.TabIndex = 28
        Me.tbx_ServicePasword.Tag = Nothing
        '
        'lblPassword
        '
        Me.lblPassword.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(0, 25)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(176, 16)
        Me.lblPassword.TabIndex = 27
        Me.lblPassword.Text = "Password"
        '
        'pnlWriteLocking
        '
        Me.pnlWriteLocking.Controls.Add(Me.prmWriteLocking)
        Me.pnlWriteLocking.Controls.Add(Me.btnWriteLocking)
        Me.pnlWriteLocking.Enabled = False
        Me.pnlWriteLocking.Location = New System.Drawing.Point(20, 285)
        Me.pnlWriteLocking.Name = "pnlWriteLocking"
        Me.pnlWriteLocking.Size = New System.Drawing.Size(584, 83)
        Me.pnlWriteLocking.TabIndex = 28
        '
        'prmWriteLocking
        '
        Me.prmWriteLocking.Caption = "WriteLocking"
        Me.prmWriteLocking.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.CBList
        Me.prmWriteLocking.Conversion = 1
        Me.prmWriteLocking.Edit = ""
        Me.prmWriteLocking.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.prmWriteLocking.Location = New System.Drawing.Point(0, 26)
        Me.prmWriteLocking.Name = "prmWriteLocking"
        Me.prmWriteLocking.Size = New System.Drawing.Size(616, 24)
        Me.prmWriteLocking.Splitter1Pos = 26
        Me.prmWriteLocking.Splitter2Pos = 6
        Me.prmWriteLocking.StringLength = 2147483647
        Me.prmWriteLocking.TabIndex = 30
        Me.prmWriteLocking.Unit = ""
        '
        'btnWriteLocking
        '
        Me.btnWriteLocking.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnWriteLocking.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWriteLocking.Location = New System.Drawing.Point(207, 55)
        Me.btnWriteLocking.Name = "btnWriteLocking"
        Me.btnWriteLocking.Size = New System.Drawing.Size(364, 21)
        Me.btnWriteLocking.TabIndex = 23
        Me.btnWriteLocking.Text = "Write"
        '
        'CFFParameterProtection
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(624, 360)
        Me.Controls.Add(Me.pnlWriteLocking)
        Me.Controls.Add(Me.pnlServicePassword)
        Me.Controls.Add(Me.lblAccessProtection)
        Me.Controls.Add(Me.FG_Acc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblHeader)
        Me.Name = "CFFParameterProtection"
        Me.Size = New System.Drawing.Size(672, 448)
        CType(Me.FG_Acc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlServicePassword.ResumeLayout(False)
        CType(Me.tbx_ServicePasword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlWriteLocking.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    Friend WithEvents FG_Acc As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pnlServicePassword As System.Windows.Forms.Panel
    Friend WithEvents tbx_ServicePasword As C1.Win.C1Input.C1TextBox
    Friend WithEvents btnWriteLocking As System.Windows.Forms.Button
    Friend WithEvents pnlWriteLocking As System.Windows.Forms.Panel
    Friend WithEvents prmWriteLocking As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents btnPassword As System.Windows.Forms.Button
    Friend WithEvents lblAccessProtection As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label

End Class
