<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataGridEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataGridEditor))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.HtmlDynamicSyntaxLanguage1 = New ActiproSoftware.SyntaxEditor.HtmlDynamicSyntaxLanguage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.dataGridView = New GalvaVik.Designer.CustomDataGrid.Grid
        Me.tcEditorTabControl = New Crownwood.DotNetMagic.Controls.TabControl
        Me.tpgLayoutTagEditor = New Crownwood.DotNetMagic.Controls.TabPage
        Me.cellEditor = New GalvaVik.Designer.CustomDataGrid.CellEditor(Me.dataGridView, Me)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcEditorTabControl.SuspendLayout()
        Me.tpgLayoutTagEditor.SuspendLayout()
        Me.SuspendLayout()
        '
        'HtmlDynamicSyntaxLanguage1
        '
        Me.HtmlDynamicSyntaxLanguage1.DefinitionXml = resources.GetString("HtmlDynamicSyntaxLanguage1.DefinitionXml")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dataGridView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tcEditorTabControl)
        Me.SplitContainer1.Size = New System.Drawing.Size(150, 150)
        Me.SplitContainer1.SplitterDistance = 100
        Me.SplitContainer1.TabIndex = 0
        Me.SplitContainer1.SplitterWidth = 2
        '
        'dataGridView
        '
        Me.dataGridView.AllowDrop = True
        Me.dataGridView.AllowUserToAddRows = False
        Me.dataGridView.AllowUserToDeleteRows = False
        Me.dataGridView.AllowUserToResizeColumns = False
        Me.dataGridView.AllowUserToResizeRows = False
        Me.dataGridView.BackgroundColor = System.Drawing.Color.White
        Me.dataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridView.DefaultCellStyle = DataGridViewCellStyle2
        Me.dataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridView.EnableHeadersVisualStyles = False
        Me.dataGridView.GridColor = System.Drawing.SystemColors.Control
        Me.dataGridView.Location = New System.Drawing.Point(0, 0)
        Me.dataGridView.MultiSelect = False
        Me.dataGridView.Name = "dataGridView"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridView.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dataGridView.Size = New System.Drawing.Size(150, 100)
        Me.dataGridView.TabIndex = 1
        '
        'tcEditorTabControl
        '
        Me.tcEditorTabControl.Appearance = Crownwood.DotNetMagic.Controls.VisualAppearance.MultiDocument
        Me.tcEditorTabControl.AutoSize = True
        Me.tcEditorTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcEditorTabControl.Location = New System.Drawing.Point(0, 0)
        Me.tcEditorTabControl.Name = "tcEditorTabControl"
        Me.tcEditorTabControl.OfficeDockSides = False
        Me.tcEditorTabControl.SelectedIndex = 0
        Me.tcEditorTabControl.ShowClose = False
        Me.tcEditorTabControl.ShowDropSelect = False
        Me.tcEditorTabControl.Size = New System.Drawing.Size(150, 46)
        Me.tcEditorTabControl.Style = CType(2, Crownwood.DotNetMagic.Common.VisualStyle)
        Me.tcEditorTabControl.TabIndex = 0
        Me.tcEditorTabControl.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tpgLayoutTagEditor})
        Me.tcEditorTabControl.TextTips = True
        Me.tcEditorTabControl.AllowDragReorder = False
        '
        'tpgLayoutTagEditor
        '
        Me.tpgLayoutTagEditor.Controls.Add(Me.cellEditor)
        Me.tpgLayoutTagEditor.Image = CType(resources.GetObject("tpgLayoutTagEditor.Image"), System.Drawing.Image)
        Me.tpgLayoutTagEditor.InactiveBackColor = System.Drawing.Color.Thistle
        Me.tpgLayoutTagEditor.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tpgLayoutTagEditor.InactiveTextColor = System.Drawing.Color.Empty
        Me.tpgLayoutTagEditor.Location = New System.Drawing.Point(1, 24)
        Me.tpgLayoutTagEditor.Name = Global.GalvaVik.Designer.CustomDataGrid.DataGridEditor.dge_BaseTabName
        Me.tpgLayoutTagEditor.SelectBackColor = System.Drawing.Color.Thistle
        Me.tpgLayoutTagEditor.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tpgLayoutTagEditor.SelectTextColor = System.Drawing.Color.Empty
        Me.tpgLayoutTagEditor.Size = New System.Drawing.Size(148, 21)
        Me.tpgLayoutTagEditor.TabIndex = 4
        Me.tpgLayoutTagEditor.Title = Global.GalvaVik.Designer.CustomDataGrid.DataGridEditor.QuickEditorName
        Me.tpgLayoutTagEditor.ToolTip = "Cell editor"
        '
        'cellEditor
        '
        Me.cellEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cellEditor.Location = New System.Drawing.Point(0, 0)
        Me.cellEditor.Name = "cellEditor"
        Me.cellEditor.ScrollBarType = CType(0, ActiproSoftware.SyntaxEditor.ScrollBarType)
        Me.cellEditor.Size = New System.Drawing.Size(148, 21)
        Me.cellEditor.TabIndex = 3
        '
        'DataGridEditor
        '
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "DataGridEditor"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcEditorTabControl.ResumeLayout(False)
        Me.tpgLayoutTagEditor.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents dataGridView As GalvaVik.Designer.CustomDataGrid.Grid
    Friend WithEvents HtmlDynamicSyntaxLanguage1 As ActiproSoftware.SyntaxEditor.HtmlDynamicSyntaxLanguage
    Friend WithEvents tcEditorTabControl As Crownwood.DotNetMagic.Controls.TabControl
    Friend WithEvents tpgLayoutTagEditor As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents cellEditor As GalvaVik.Designer.CustomDataGrid.CellEditor

End Class
