<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_LoadCase
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ComboBox_ForceDefinition = New System.Windows.Forms.ComboBox()
        Me.TextBox_Fx = New System.Windows.Forms.TextBox()
        Me.TextBox_Mz = New System.Windows.Forms.TextBox()
        Me.TextBox_Fy = New System.Windows.Forms.TextBox()
        Me.Label_Fx = New System.Windows.Forms.Label()
        Me.Label_FxUnit = New System.Windows.Forms.Label()
        Me.Label_Fy = New System.Windows.Forms.Label()
        Me.Label_Mz = New System.Windows.Forms.Label()
        Me.Label_FyUnit = New System.Windows.Forms.Label()
        Me.Label_MzUnit = New System.Windows.Forms.Label()
        Me.ComboBox_LoadPositionType = New System.Windows.Forms.ComboBox()
        Me.Label_xUnit = New System.Windows.Forms.Label()
        Me.Label_x = New System.Windows.Forms.Label()
        Me.TextBox_x = New System.Windows.Forms.TextBox()
        Me.Label_y = New System.Windows.Forms.Label()
        Me.Label_yUnit = New System.Windows.Forms.Label()
        Me.TextBox_y = New System.Windows.Forms.TextBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.TextBox_DeltaY = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox_DeltaX = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ComboBox_LoadGroup = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label_cy = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label_cx = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label_Ly = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label_Lx = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ComboBox_Loadcases = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboBox_ForceDefinition
        '
        Me.ComboBox_ForceDefinition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_ForceDefinition.FormattingEnabled = True
        Me.ComboBox_ForceDefinition.Location = New System.Drawing.Point(8, 23)
        Me.ComboBox_ForceDefinition.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox_ForceDefinition.Name = "ComboBox_ForceDefinition"
        Me.ComboBox_ForceDefinition.Size = New System.Drawing.Size(276, 24)
        Me.ComboBox_ForceDefinition.TabIndex = 1
        '
        'TextBox_Fx
        '
        Me.TextBox_Fx.Location = New System.Drawing.Point(72, 57)
        Me.TextBox_Fx.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Fx.Name = "TextBox_Fx"
        Me.TextBox_Fx.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_Fx.TabIndex = 2
        Me.TextBox_Fx.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_Mz
        '
        Me.TextBox_Mz.Location = New System.Drawing.Point(72, 121)
        Me.TextBox_Mz.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Mz.Name = "TextBox_Mz"
        Me.TextBox_Mz.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_Mz.TabIndex = 3
        Me.TextBox_Mz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_Fy
        '
        Me.TextBox_Fy.Location = New System.Drawing.Point(72, 89)
        Me.TextBox_Fy.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Fy.Name = "TextBox_Fy"
        Me.TextBox_Fy.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_Fy.TabIndex = 4
        Me.TextBox_Fy.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_Fx
        '
        Me.Label_Fx.AutoSize = True
        Me.Label_Fx.Location = New System.Drawing.Point(36, 60)
        Me.Label_Fx.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Fx.Name = "Label_Fx"
        Me.Label_Fx.Size = New System.Drawing.Size(26, 17)
        Me.Label_Fx.TabIndex = 5
        Me.Label_Fx.Text = "F x"
        '
        'Label_FxUnit
        '
        Me.Label_FxUnit.AutoSize = True
        Me.Label_FxUnit.Location = New System.Drawing.Point(213, 60)
        Me.Label_FxUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_FxUnit.Name = "Label_FxUnit"
        Me.Label_FxUnit.Size = New System.Drawing.Size(25, 17)
        Me.Label_FxUnit.TabIndex = 6
        Me.Label_FxUnit.Text = "kN"
        '
        'Label_Fy
        '
        Me.Label_Fy.AutoSize = True
        Me.Label_Fy.Location = New System.Drawing.Point(36, 92)
        Me.Label_Fy.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Fy.Name = "Label_Fy"
        Me.Label_Fy.Size = New System.Drawing.Size(27, 17)
        Me.Label_Fy.TabIndex = 7
        Me.Label_Fy.Text = "F y"
        '
        'Label_Mz
        '
        Me.Label_Mz.AutoSize = True
        Me.Label_Mz.Location = New System.Drawing.Point(36, 124)
        Me.Label_Mz.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Mz.Name = "Label_Mz"
        Me.Label_Mz.Size = New System.Drawing.Size(30, 17)
        Me.Label_Mz.TabIndex = 8
        Me.Label_Mz.Text = "M z"
        '
        'Label_FyUnit
        '
        Me.Label_FyUnit.AutoSize = True
        Me.Label_FyUnit.Location = New System.Drawing.Point(213, 92)
        Me.Label_FyUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_FyUnit.Name = "Label_FyUnit"
        Me.Label_FyUnit.Size = New System.Drawing.Size(25, 17)
        Me.Label_FyUnit.TabIndex = 9
        Me.Label_FyUnit.Text = "kN"
        '
        'Label_MzUnit
        '
        Me.Label_MzUnit.AutoSize = True
        Me.Label_MzUnit.Location = New System.Drawing.Point(213, 124)
        Me.Label_MzUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_MzUnit.Name = "Label_MzUnit"
        Me.Label_MzUnit.Size = New System.Drawing.Size(36, 17)
        Me.Label_MzUnit.TabIndex = 10
        Me.Label_MzUnit.Text = "kNm"
        '
        'ComboBox_LoadPositionType
        '
        Me.ComboBox_LoadPositionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_LoadPositionType.FormattingEnabled = True
        Me.ComboBox_LoadPositionType.Location = New System.Drawing.Point(8, 23)
        Me.ComboBox_LoadPositionType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox_LoadPositionType.Name = "ComboBox_LoadPositionType"
        Me.ComboBox_LoadPositionType.Size = New System.Drawing.Size(289, 24)
        Me.ComboBox_LoadPositionType.TabIndex = 11
        '
        'Label_xUnit
        '
        Me.Label_xUnit.AutoSize = True
        Me.Label_xUnit.Location = New System.Drawing.Point(208, 60)
        Me.Label_xUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_xUnit.Name = "Label_xUnit"
        Me.Label_xUnit.Size = New System.Drawing.Size(19, 17)
        Me.Label_xUnit.TabIndex = 14
        Me.Label_xUnit.Text = "m"
        '
        'Label_x
        '
        Me.Label_x.AutoSize = True
        Me.Label_x.Location = New System.Drawing.Point(43, 60)
        Me.Label_x.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_x.Name = "Label_x"
        Me.Label_x.Size = New System.Drawing.Size(14, 17)
        Me.Label_x.TabIndex = 13
        Me.Label_x.Text = "x"
        '
        'TextBox_x
        '
        Me.TextBox_x.Location = New System.Drawing.Point(67, 57)
        Me.TextBox_x.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_x.Name = "TextBox_x"
        Me.TextBox_x.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_x.TabIndex = 12
        Me.TextBox_x.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label_y
        '
        Me.Label_y.AutoSize = True
        Me.Label_y.Location = New System.Drawing.Point(43, 92)
        Me.Label_y.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_y.Name = "Label_y"
        Me.Label_y.Size = New System.Drawing.Size(15, 17)
        Me.Label_y.TabIndex = 15
        Me.Label_y.Text = "y"
        '
        'Label_yUnit
        '
        Me.Label_yUnit.AutoSize = True
        Me.Label_yUnit.Location = New System.Drawing.Point(208, 92)
        Me.Label_yUnit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_yUnit.Name = "Label_yUnit"
        Me.Label_yUnit.Size = New System.Drawing.Size(19, 17)
        Me.Label_yUnit.TabIndex = 16
        Me.Label_yUnit.Text = "m"
        '
        'TextBox_y
        '
        Me.TextBox_y.Location = New System.Drawing.Point(67, 89)
        Me.TextBox_y.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_y.Name = "TextBox_y"
        Me.TextBox_y.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_y.TabIndex = 17
        Me.TextBox_y.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Button_OK
        '
        Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button_OK.Location = New System.Drawing.Point(544, 460)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(100, 28)
        Me.Button_OK.TabIndex = 18
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(436, 460)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(100, 28)
        Me.Button_Cancel.TabIndex = 19
        Me.Button_Cancel.Text = "Abbrechen"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'TextBox_DeltaY
        '
        Me.TextBox_DeltaY.Location = New System.Drawing.Point(67, 174)
        Me.TextBox_DeltaY.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_DeltaY.Name = "TextBox_DeltaY"
        Me.TextBox_DeltaY.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_DeltaY.TabIndex = 25
        Me.TextBox_DeltaY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(208, 177)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(20, 17)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "%"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(33, 177)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 17)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Δy"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(208, 145)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(20, 17)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "%"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(33, 145)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(23, 17)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Δx"
        '
        'TextBox_DeltaX
        '
        Me.TextBox_DeltaX.Location = New System.Drawing.Point(67, 142)
        Me.TextBox_DeltaX.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_DeltaX.Name = "TextBox_DeltaX"
        Me.TextBox_DeltaX.Size = New System.Drawing.Size(132, 22)
        Me.TextBox_DeltaX.TabIndex = 20
        Me.TextBox_DeltaX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(24, 94)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(56, 17)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Gruppe"
        '
        'ComboBox_LoadGroup
        '
        Me.ComboBox_LoadGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_LoadGroup.Enabled = False
        Me.ComboBox_LoadGroup.FormattingEnabled = True
        Me.ComboBox_LoadGroup.Location = New System.Drawing.Point(92, 90)
        Me.ComboBox_LoadGroup.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox_LoadGroup.Name = "ComboBox_LoadGroup"
        Me.ComboBox_LoadGroup.Size = New System.Drawing.Size(332, 24)
        Me.ComboBox_LoadGroup.TabIndex = 27
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.ComboBox_ForceDefinition)
        Me.GroupBox1.Controls.Add(Me.TextBox_Fx)
        Me.GroupBox1.Controls.Add(Me.TextBox_Mz)
        Me.GroupBox1.Controls.Add(Me.TextBox_Fy)
        Me.GroupBox1.Controls.Add(Me.Label_Fx)
        Me.GroupBox1.Controls.Add(Me.Label_FxUnit)
        Me.GroupBox1.Controls.Add(Me.Label_Fy)
        Me.GroupBox1.Controls.Add(Me.Label_Mz)
        Me.GroupBox1.Controls.Add(Me.Label_FyUnit)
        Me.GroupBox1.Controls.Add(Me.Label_MzUnit)
        Me.GroupBox1.Location = New System.Drawing.Point(20, 123)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(309, 327)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Last"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label_cy)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label_cx)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label_Ly)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label_Lx)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 153)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(293, 167)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Grundrissabmessungen"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(8, 20)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(169, 17)
        Me.Label23.TabIndex = 19
        Me.Label23.Text = "Umschriebenes Rechteck"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(8, 95)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(127, 17)
        Me.Label22.TabIndex = 18
        Me.Label22.Text = "Steifigkeitszentrum"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(205, 138)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(19, 17)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "m"
        '
        'Label_cy
        '
        Me.Label_cy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_cy.Location = New System.Drawing.Point(105, 138)
        Me.Label_cy.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_cy.Name = "Label_cy"
        Me.Label_cy.Size = New System.Drawing.Size(87, 15)
        Me.Label_cy.TabIndex = 16
        Me.Label_cy.Text = "0"
        Me.Label_cy.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(29, 138)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(26, 17)
        Me.Label21.TabIndex = 15
        Me.Label21.Text = "c y"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(205, 118)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(19, 17)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "m"
        '
        'Label_cx
        '
        Me.Label_cx.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_cx.Location = New System.Drawing.Point(105, 118)
        Me.Label_cx.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_cx.Name = "Label_cx"
        Me.Label_cx.Size = New System.Drawing.Size(87, 15)
        Me.Label_cx.TabIndex = 13
        Me.Label_cx.Text = "0"
        Me.Label_cx.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(29, 118)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(25, 17)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "c x"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(205, 70)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(19, 17)
        Me.Label13.TabIndex = 11
        Me.Label13.Text = "m"
        '
        'Label_Ly
        '
        Me.Label_Ly.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Ly.Location = New System.Drawing.Point(105, 70)
        Me.Label_Ly.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Ly.Name = "Label_Ly"
        Me.Label_Ly.Size = New System.Drawing.Size(87, 15)
        Me.Label_Ly.TabIndex = 10
        Me.Label_Ly.Text = "0"
        Me.Label_Ly.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(29, 70)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(22, 17)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "l y"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(205, 48)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(19, 17)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "m"
        '
        'Label_Lx
        '
        Me.Label_Lx.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Lx.Location = New System.Drawing.Point(105, 48)
        Me.Label_Lx.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Lx.Name = "Label_Lx"
        Me.Label_Lx.Size = New System.Drawing.Size(87, 15)
        Me.Label_Lx.TabIndex = 7
        Me.Label_Lx.Text = "0"
        Me.Label_Lx.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(29, 47)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(21, 17)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "l x"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ComboBox_LoadPositionType)
        Me.GroupBox2.Controls.Add(Me.TextBox_x)
        Me.GroupBox2.Controls.Add(Me.Label_x)
        Me.GroupBox2.Controls.Add(Me.Label_xUnit)
        Me.GroupBox2.Controls.Add(Me.TextBox_DeltaY)
        Me.GroupBox2.Controls.Add(Me.Label_y)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label_yUnit)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TextBox_y)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.TextBox_DeltaX)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(337, 123)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(307, 228)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Position"
        '
        'ComboBox_Loadcases
        '
        Me.ComboBox_Loadcases.FormattingEnabled = True
        Me.ComboBox_Loadcases.Location = New System.Drawing.Point(92, 12)
        Me.ComboBox_Loadcases.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox_Loadcases.Name = "ComboBox_Loadcases"
        Me.ComboBox_Loadcases.Size = New System.Drawing.Size(332, 24)
        Me.ComboBox_Loadcases.TabIndex = 30
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(433, 10)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 28)
        Me.Button1.TabIndex = 31
        Me.Button1.Text = "Neu"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(541, 10)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 28)
        Me.Button2.TabIndex = 32
        Me.Button2.Text = "Entfernen"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Form_LoadCase
        '
        Me.AcceptButton = Me.Button_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(660, 503)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ComboBox_Loadcases)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboBox_LoadGroup)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "Form_LoadCase"
        Me.Text = "Lastfall"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBox_ForceDefinition As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox_Fx As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Mz As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Fy As System.Windows.Forms.TextBox
    Friend WithEvents Label_Fx As System.Windows.Forms.Label
    Friend WithEvents Label_FxUnit As System.Windows.Forms.Label
    Friend WithEvents Label_Fy As System.Windows.Forms.Label
    Friend WithEvents Label_Mz As System.Windows.Forms.Label
    Friend WithEvents Label_FyUnit As System.Windows.Forms.Label
    Friend WithEvents Label_MzUnit As System.Windows.Forms.Label
    Friend WithEvents ComboBox_LoadPositionType As System.Windows.Forms.ComboBox
    Friend WithEvents Label_xUnit As System.Windows.Forms.Label
    Friend WithEvents Label_x As System.Windows.Forms.Label
    Friend WithEvents TextBox_x As System.Windows.Forms.TextBox
    Friend WithEvents Label_y As System.Windows.Forms.Label
    Friend WithEvents Label_yUnit As System.Windows.Forms.Label
    Friend WithEvents TextBox_y As System.Windows.Forms.TextBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox_DeltaX As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_LoadGroup As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox_Loadcases As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox_DeltaY As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label_cy As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label_cx As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label_Ly As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label_Lx As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
