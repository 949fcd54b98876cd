Imports JALDETO.GUI
Imports JALDETO.GUI.Controls


Partial Class CFFMeasurement
	Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm
#Region " Windows Form Designer generated code "

	'UserControl overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Friend WithEvents ValueBar As CJaldetoValueBar
	Friend WithEvents pcOutVal As CParameterControl
	Friend WithEvents lblHeader As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cbxCyclicUpdate As System.Windows.Forms.CheckBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.ValueBar = New CJaldetoValueBar
		Me.pcOutVal = New CParameterControl
		Me.lblHeader = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.cbxCyclicUpdate = New System.Windows.Forms.CheckBox
		Me.cpOutStatus = New CParameterControl
		Me.cpLowRange = New CParameterControl
		Me.cpUnit = New CParameterControl
		Me.cmbDecimal = New System.Windows.Forms.ComboBox
		Me.lblDecimal = New System.Windows.Forms.Label
		Me.cpHighRange = New CParameterControl
		Me.SuspendLayout()
		'
		'ValueBar
		'
		Me.ValueBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ValueBar.BackColor = System.Drawing.Color.White
		Me.ValueBar.BarColor = System.Drawing.Color.Blue
		Me.ValueBar.Location = New System.Drawing.Point(16, 215)
		Me.ValueBar.Name = "ValueBar"
		Me.ValueBar.ScaleFixed = False
		Me.ValueBar.ScaleMax = 40
		Me.ValueBar.ScaleMin = 0
		Me.ValueBar.Size = New System.Drawing.Size(704, 40)
		Me.ValueBar.TabIndex = 1
		Me.ValueBar.Value = 0
		'
		'pcOutVal
		'
		Me.pcOutVal.Caption = "Value"
		Me.pcOutVal.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.FLOAT
		Me.pcOutVal.Conversion = 1.0R
		Me.pcOutVal.Edit = ""
		Me.pcOutVal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.pcOutVal.Location = New System.Drawing.Point(21, 53)
		Me.pcOutVal.Name = "pcOutVal"
		Me.pcOutVal.Size = New System.Drawing.Size(700, 24)
		Me.pcOutVal.Splitter1Pos = 17
		Me.pcOutVal.Splitter2Pos = 9
		Me.pcOutVal.StringLength = 2147483647
		Me.pcOutVal.TabIndex = 2
		Me.pcOutVal.Unit = "Unit"
		'
		'lblHeader
		'
		Me.lblHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
		Me.lblHeader.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblHeader.Location = New System.Drawing.Point(0, 0)
		Me.lblHeader.Name = "lblHeader"
		Me.lblHeader.Size = New System.Drawing.Size(736, 32)
		Me.lblHeader.TabIndex = 17
		Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label2
		'
		Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
		Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(0, 328)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(736, 80)
		Me.Label2.TabIndex = 18
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cbxCyclicUpdate
		'
		Me.cbxCyclicUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cbxCyclicUpdate.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
		Me.cbxCyclicUpdate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cbxCyclicUpdate.Location = New System.Drawing.Point(104, 356)
		Me.cbxCyclicUpdate.Name = "cbxCyclicUpdate"
		Me.cbxCyclicUpdate.Size = New System.Drawing.Size(232, 24)
		Me.cbxCyclicUpdate.TabIndex = 19
		Me.cbxCyclicUpdate.Text = "CheckBox1"
		'
		'cpOutStatus
		'
		Me.cpOutStatus.Caption = "Status"
		Me.cpOutStatus.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.LIST
		Me.cpOutStatus.Conversion = 1.0R
		Me.cpOutStatus.Edit = "CBOX_ValueStatus"
		Me.cpOutStatus.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cpOutStatus.Location = New System.Drawing.Point(21, 82)
		Me.cpOutStatus.Name = "cpOutStatus"
		Me.cpOutStatus.Size = New System.Drawing.Size(700, 24)
		Me.cpOutStatus.Splitter1Pos = 17
		Me.cpOutStatus.Splitter2Pos = 9
		Me.cpOutStatus.StringLength = 2147483647
		Me.cpOutStatus.TabIndex = 21
		Me.cpOutStatus.Unit = ""
		'
		'cpLowRange
		'
		Me.cpLowRange.Caption = "Lower Range "
		Me.cpLowRange.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.FLOAT
		Me.cpLowRange.Conversion = 1.0R
		Me.cpLowRange.Edit = ""
		Me.cpLowRange.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cpLowRange.Location = New System.Drawing.Point(21, 142)
		Me.cpLowRange.Name = "cpLowRange"
		Me.cpLowRange.Size = New System.Drawing.Size(700, 24)
		Me.cpLowRange.Splitter1Pos = 17
		Me.cpLowRange.Splitter2Pos = 9
		Me.cpLowRange.StringLength = 2147483647
		Me.cpLowRange.TabIndex = 23
		Me.cpLowRange.Unit = "Unit"
		'
		'cpUnit
		'
		Me.cpUnit.Caption = "Invisible unit"
		Me.cpUnit.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.LIST
		Me.cpUnit.Conversion = 1.0R
		Me.cpUnit.Edit = "UNIT_TABLE"
		Me.cpUnit.Location = New System.Drawing.Point(240, 264)
		Me.cpUnit.Name = "cpUnit"
		Me.cpUnit.Size = New System.Drawing.Size(480, 24)
		Me.cpUnit.Splitter1Pos = 44
		Me.cpUnit.Splitter2Pos = 14
		Me.cpUnit.StringLength = 2147483647
		Me.cpUnit.TabIndex = 24
		Me.cpUnit.Unit = ""
		'
		'cmbDecimal
		'
		Me.cmbDecimal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cmbDecimal.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
		Me.cmbDecimal.Location = New System.Drawing.Point(188, 172)
		Me.cmbDecimal.MaxLength = 10
		Me.cmbDecimal.Name = "cmbDecimal"
		Me.cmbDecimal.Size = New System.Drawing.Size(96, 23)
		Me.cmbDecimal.TabIndex = 25
		Me.cmbDecimal.Text = "0"
		'
		'lblDecimal
		'
		Me.lblDecimal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.lblDecimal.Location = New System.Drawing.Point(21, 178)
		Me.lblDecimal.Name = "lblDecimal"
		Me.lblDecimal.Size = New System.Drawing.Size(144, 24)
		Me.lblDecimal.TabIndex = 26
		Me.lblDecimal.Text = "Decimal"
		'
		'cpHighRange
		'
		Me.cpHighRange.Caption = "Upper Range "
		Me.cpHighRange.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.FLOAT
		Me.cpHighRange.Conversion = 1.0R
		Me.cpHighRange.Edit = ""
		Me.cpHighRange.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cpHighRange.Location = New System.Drawing.Point(21, 112)
		Me.cpHighRange.Name = "cpHighRange"
		Me.cpHighRange.Size = New System.Drawing.Size(700, 24)
		Me.cpHighRange.Splitter1Pos = 17
		Me.cpHighRange.Splitter2Pos = 9
		Me.cpHighRange.StringLength = 2147483647
		Me.cpHighRange.TabIndex = 27
		Me.cpHighRange.Unit = "Unit"
		'
		'CFFMeasurement
		'
		Me.AutoScroll = True
		Me.AutoScrollMinSize = New System.Drawing.Size(736, 408)
		Me.Controls.Add(Me.cpHighRange)
		Me.Controls.Add(Me.lblDecimal)
		Me.Controls.Add(Me.cmbDecimal)
		Me.Controls.Add(Me.cpUnit)
		Me.Controls.Add(Me.cpLowRange)
		Me.Controls.Add(Me.cpOutStatus)
		Me.Controls.Add(Me.cbxCyclicUpdate)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.lblHeader)
		Me.Controls.Add(Me.pcOutVal)
		Me.Controls.Add(Me.ValueBar)
		Me.Name = "CFFMeasurement"
		Me.Size = New System.Drawing.Size(736, 408)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cpLowRange As JALDETO.GUI.Controls.CParameterControl
	Friend WithEvents cpUnit As JALDETO.GUI.Controls.CParameterControl
	Friend WithEvents cpOutStatus As JALDETO.GUI.Controls.CParameterControl
	Friend WithEvents lblDecimal As System.Windows.Forms.Label
	Friend WithEvents cmbDecimal As System.Windows.Forms.ComboBox
	Friend WithEvents cpHighRange As JALDETO.GUI.Controls.CParameterControl

#End Region
End Class
