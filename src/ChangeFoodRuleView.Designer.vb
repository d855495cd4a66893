<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeFoodRuleView
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_Navigator_Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle4 = New System.Windows.Forms.DataGridViewCellStyle
        Me.txtChangeRuleName = New System.Windows.Forms.TextBox
        Me.bsChangeFoodRule = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblRuleName = New System.Windows.Forms.Label
        Me.grdFoods = New TALMEBEX.Infrastructure.Control.WICDataGridView
        Me.btnRemoveRow = New System.Windows.Forms.Button
        Me.btnAddRow = New System.Windows.Forms.Button
        Me.lblGridheader = New System.Windows.Forms.Label
        Me.cboProfile = New TALMEBEX.Infrastructure.Control.WICComboBox
        Me.lblProfile = New System.Windows.Forms.Label
        Me.extBase = New TALMEBEX.Infrastructure.Control.WICExtender(Me.components)
        Me.bsFoods = New System.Windows.Forms.BindingSource(Me.components)
        Me.hpHlp = New System.Windows.Forms.HelpProvider
        Me.cboSubcategory = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.cboChangeType = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.txtQuantity = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.bsChangeFoodRule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFoods, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsFoods, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BaseNavigatorUserControl
        '
        Me.baseNavigatorUserControl.BindingSource = Me.bsChangeFoodRule
        Me.baseNavigatorUserControl.NavigatorAddIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorAddIsUsed = True
        Me.baseNavigatorUserControl.NavigatorDeleteIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorDeleteIsUsed = True
        Me.baseNavigatorUserControl.NavigatorEditIsEnabled = False
        Me.baseNavigatorUserControl.NavigatorEditIsUsed = True
        Me.baseNavigatorUserControl.NavigatorLabelText = "Change Food Rule"
        Me.baseNavigatorUserControl.TabIndex = 0
        '
        'lblmodifiedDate
        '
        Me.lblmodifiedDate.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsChangeFoodRule, "AllModifiedDate", True))
        Me.extBase.SetNeverResize(Me.lblmodifiedDate, False)
        Me.extBase.SetRequired(Me.lblmodifiedDate, False)
        Me.lblmodifiedDate.UseMnemonic = False
        '
        'lblModifiedUser
        '
        Me.lblModifiedUser.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsChangeFoodRule, "AllModifiedUser", True))
        Me.extBase.SetNeverResize(Me.lblModifiedUser, False)
        Me.extBase.SetRequired(Me.lblModifiedUser, False)
        Me.lblModifiedUser.UseMnemonic = False
        '
        'txtFocus
        '
        Me.extBase.SetCanBeNegative(Me.txtFocus, False)
        Me.extBase.SetIntegerLength(Me.txtFocus, CType(0, Byte))
        Me.extBase.SetValueType(Me.txtFocus, TALMEBEX.Infrastructure.Control.AcceptedType.string_type)
        '
        'txtChangeRuleName
        '
        Me.extBase.SetCanBeNegative(Me.txtChangeRuleName, False)
        Me.txtChangeRuleName.DataBindings.Add(New TALMEBEX.Infrastructure.Control.WicBinding("Text", Me.bsChangeFoodRule, "Name", True))
        Me.extBase.SetIntegerLength(Me.txtChangeRuleName, CType(0, Byte))
        Me.txtChangeRuleName.Location = New System.Drawing.Point(162, 78)
        Me.txtChangeRuleName.MaxLength = 50
        Me.txtChangeRuleName.Name = "txtChangeRuleName"
        Me.txtChangeRuleName.Size = New System.Drawing.Size(297, 20)
        Me.txtChangeRuleName.TabIndex = 2
        Me.extBase.SetValueType(Me.txtChangeRuleName, TALMEBEX.Infrastructure.Control.AcceptedType.string_type)
        '
        'bsChangeFoodRule
        '
        Me.bsChangeFoodRule.AllowNew = False
        Me.bsChangeFoodRule.DataMember = "cChangeFoodRuleList"
        Me.bsChangeFoodRule.DataSource = GetType(TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleDatasetEntity)
        '
        'lblRuleName
        '
        Me.lblRuleName.ForeColor = System.Drawing.Color.Red
        Me.lblRuleName.Location = New System.Drawing.Point(48, 79)
        Me.lblRuleName.Name = "lblRuleName"
        Me.extBase.SetNeverResize(Me.lblRuleName, False)
        Me.extBase.SetRequired(Me.lblRuleName, True)
        Me.lblRuleName.Size = New System.Drawing.Size(108, 13)
        Me.lblRuleName.TabIndex = 1
        Me.lblRuleName.Text = "*Change Rule Name"
        Me.lblRuleName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRuleName.UseMnemonic = False
        '
        'grdFoods
        '
        Me.grdFoods.AddRowButton = Nothing
        Me.grdFoods.AllowUserToAddRows = False
        Me.grdFoods.AllowUserToDeleteRows = False
        Me.grdFoods.AllowUserToResizeColumns = False
        Me.grdFoods.AllowUserToResizeRows = False
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Lavender
        DataGridViewCellStyle9.ForeColor = System.Drawing.Color.MidnightBlue
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.CadetBlue
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        Me.grdFoods.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle9
        Me.grdFoods.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdFoods.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.MidnightBlue
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFoods.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.grdFoods.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFoods.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cboSubcategory, Me.cboChangeType, Me.txtQuantity})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.MidnightBlue
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.CadetBlue
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFoods.DefaultCellStyle = DataGridViewCellStyle6
        Me.grdFoods.EnableHeadersVisualStyles = False
        Me.grdFoods.GridColor = System.Drawing.SystemColors.Control
        Me.grdFoods.Location = New System.Drawing.Point(121, 193)
        Me.grdFoods.MultiSelect = False
        Me.grdFoods.Name = "grdFoods"
        Me.grdFoods.RemoveRowButton = Nothing
        Me.grdFoods.RowEditing = -1
        Me.grdFoods.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.MidnightBlue
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdFoods.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.grdFoods.RowHeadersWidth = 21
        Me.grdFoods.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.MidnightBlue
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.CadetBlue
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        Me.grdFoods.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.grdFoods.RowValid = True
        Me.grdFoods.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdFoods.Size = New System.Drawing.Size(560, 243)
        Me.grdFoods.TabIndex = 8
        '
        'btnRemoveRow
        '
        Me.btnRemoveRow.Location = New System.Drawing.Point(12, 202)
        Me.btnRemoveRow.Name = "btnRemoveRow"
        Me.btnRemoveRow.Size = New System.Drawing.Size(80, 23)
        Me.btnRemoveRow.TabIndex = 6
        Me.btnRemoveRow.Text = "&Remove Row"
        Me.btnRemoveRow.UseVisualStyleBackColor = True
        '
        'btnAddRow
        '
        Me.btnAddRow.Location = New System.Drawing.Point(12, 173)
        Me.btnAddRow.Name = "btnAddRow"
        Me.btnAddRow.Size = New System.Drawing.Size(80, 23)
        Me.btnAddRow.TabIndex = 5
        Me.btnAddRow.Text = "&Add Row"
        Me.btnAddRow.UseVisualStyleBackColor = True
        '
        'lblGridheader
        '
        Me.lblGridheader.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblGridheader.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblGridheader.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblGridheader.Location = New System.Drawing.Point(121, 173)
        Me.lblGridheader.Name = "lblGridheader"
        Me.extBase.SetNeverResize(Me.lblGridheader, False)
        Me.extBase.SetRequired(Me.lblGridheader, False)
        Me.lblGridheader.Size = New System.Drawing.Size(560, 20)
        Me.lblGridheader.TabIndex = 7
        Me.lblGridheader.Text = "Milestone Food Changes"
        Me.lblGridheader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblGridheader.UseMnemonic = False
        '
        'cboProfile
        '
        Me.cboProfile.AllowNull = False
        Me.cboProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfile.FormattingEnabled = True
        Me.cboProfile.Location = New System.Drawing.Point(162, 122)
        Me.cboProfile.MyActiveList = Nothing
        Me.cboProfile.MyList = Nothing
        Me.cboProfile.Name = "cboProfile"
        Me.cboProfile.ReadOnly = False
        Me.cboProfile.Size = New System.Drawing.Size(308, 21)
        Me.cboProfile.TabIndex = 4
        Me.cboProfile.Type = TALMEBEX.Infrastructure.Control.AcceptedType.string_type
        '
        'lblProfile
        '
        Me.lblProfile.ForeColor = System.Drawing.Color.Red
        Me.lblProfile.Location = New System.Drawing.Point(32, 125)
        Me.lblProfile.Name = "lblProfile"
        Me.extBase.SetNeverResize(Me.lblProfile, False)
        Me.extBase.SetRequired(Me.lblProfile, True)
        Me.lblProfile.Size = New System.Drawing.Size(124, 13)
        Me.lblProfile.TabIndex = 3
        Me.lblProfile.Text = "*Arrive at Profile"
        Me.lblProfile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblProfile.UseMnemonic = False
        '
        'bsFoods
        '
        Me.bsFoods.DataMember = "cChangeFoodRuleProdContainerList"
        Me.bsFoods.DataSource = Me.bsChangeFoodRule
        '
        'hpHlp
        '
        Me.hpHlp.HelpNamespace = "TALMEBEX_Help.chm"
        '
        'cboSubcategory
        '
        Me.cboSubcategory.DataPropertyName = "PCon_ID"
        Me.cboSubcategory.DropDownWidth = 275
        Me.cboSubcategory.HeaderText = "Subcategory"
        Me.cboSubcategory.MinimumWidth = 100
        Me.cboSubcategory.Name = "cboSubcategory"
        Me.cboSubcategory.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboSubcategory.Width = 320
        '
        'cboChangeType
        '
        Me.cboChangeType.DataPropertyName = "ChangeTypeCd"
        Me.cboChangeType.HeaderText = "Change Type"
        Me.cboChangeType.MinimumWidth = 50
        Me.cboChangeType.Name = "cboChangeType"
        Me.cboChangeType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboChangeType.Width = 140
        '
        'txtQuantity
        '
        Me.txtQuantity.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.txtQuantity.DataPropertyName = "DisplayQuantity"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.txtQuantity.DefaultCellStyle = DataGridViewCellStyle4
        Me.txtQuantity.HeaderText = "Quantity"
        Me.txtQuantity.MaxInputLength = 6
        Me.txtQuantity.MinimumWidth = 40
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'ChangeFoodRuleView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.lblProfile)
        Me.Controls.Add(Me.cboProfile)
        Me.Controls.Add(Me.grdFoods)
        Me.Controls.Add(Me.btnRemoveRow)
        Me.Controls.Add(Me.btnAddRow)
        Me.Controls.Add(Me.lblGridheader)
        Me.Controls.Add(Me.txtChangeRuleName)
        Me.Controls.Add(Me.lblRuleName)
        Me.HeaderText = "Change Food Rule"
        Me.hpHlp.SetHelpKeyword(Me, "/Food_Management_Panels/Change_Food_Rule_Panel.htm")
        Me.hpHlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "ChangeFoodRuleView"
        Me.hpHlp.SetShowHelp(Me, True)
        Me.Text = "ChangeFoodRuleView"
        Me.ViewName = "Change Food Rule"
        Me.Controls.SetChildIndex(Me.txtFocus, 0)
        Me.Controls.SetChildIndex(Me.lblModifiedUser, 0)
        Me.Controls.SetChildIndex(Me.lblmodifiedDate, 0)
        Me.Controls.SetChildIndex(Me.baseNavigatorUserControl, 0)
        Me.Controls.SetChildIndex(Me.lblRuleName, 0)
        Me.Controls.SetChildIndex(Me.txtChangeRuleName, 0)
        Me.Controls.SetChildIndex(Me.lblGridheader, 0)
        Me.Controls.SetChildIndex(Me.btnAddRow, 0)
        Me.Controls.SetChildIndex(Me.btnRemoveRow, 0)
        Me.Controls.SetChildIndex(Me.grdFoods, 0)
        Me.Controls.SetChildIndex(Me.cboProfile, 0)
        Me.Controls.SetChildIndex(Me.lblProfile, 0)
        CType(Me.bsChangeFoodRule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFoods, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsFoods, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtChangeRuleName As System.Windows.Forms.TextBox
    Friend WithEvents lblRuleName As System.Windows.Forms.Label
    Friend WithEvents grdFoods As TALMEBEX.Infrastructure.Control.WICDataGridView
    Friend WithEvents btnRemoveRow As System.Windows.Forms.Button
    Friend WithEvents btnAddRow As System.Windows.Forms.Button
    Friend WithEvents lblGridheader As System.Windows.Forms.Label
    Friend WithEvents cboProfile As TALMEBEX.Infrastructure.Control.WICComboBox
    Friend WithEvents lblProfile As System.Windows.Forms.Label
    Friend WithEvents extBase As TALMEBEX.Infrastructure.Control.WICExtender
    Friend WithEvents bsChangeFoodRule As System.Windows.Forms.BindingSource
    Friend WithEvents bsFoods As System.Windows.Forms.BindingSource
    Friend WithEvents hpHlp As System.Windows.Forms.HelpProvider
    Friend WithEvents cboSubcategory As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cboChangeType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents txtQuantity As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
