Namespace Simplebim.Prototypes
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class controlHVACSubSystemSelector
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
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Me.UltraOptionSetDirection = New Infragistics.Win.UltraWinEditors.UltraOptionSet()
        Me.UltraCheckEditorOn = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditorSelectObjNoGeometry = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        CType(Me.UltraOptionSetDirection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditorOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditorSelectObjNoGeometry, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraOptionSetDirection
        '
        ValueListItem5.DataValue = "HVAC"
        ValueListItem5.DisplayText = "HVAC Systems"
        ValueListItem6.DataValue = "Windows"
        ValueListItem6.DisplayText = "Window Systems"
        Me.UltraOptionSetDirection.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem5, ValueListItem6})
        Me.UltraOptionSetDirection.Location = New System.Drawing.Point(0, 0)
        Me.UltraOptionSetDirection.Name = "UltraOptionSetDirection"
        Me.UltraOptionSetDirection.Size = New System.Drawing.Size(217, 32)
        Me.UltraOptionSetDirection.TabIndex = 0
        '
        'UltraCheckEditorOn
        '
        Me.UltraCheckEditorOn.Location = New System.Drawing.Point(4, 39)
        Me.UltraCheckEditorOn.Name = "UltraCheckEditorOn"
        Me.UltraCheckEditorOn.Size = New System.Drawing.Size(170, 27)
        Me.UltraCheckEditorOn.TabIndex = 1
        Me.UltraCheckEditorOn.Text = "Enable HVAC Selector"
        '
        'UltraCheckEditorSelectObjNoGeometry
        '
        Me.UltraCheckEditorSelectObjNoGeometry.Checked = True
        Me.UltraCheckEditorSelectObjNoGeometry.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UltraCheckEditorSelectObjNoGeometry.Location = New System.Drawing.Point(4, 72)
        Me.UltraCheckEditorSelectObjNoGeometry.Name = "UltraCheckEditorSelectObjNoGeometry"
        Me.UltraCheckEditorSelectObjNoGeometry.Size = New System.Drawing.Size(246, 26)
        Me.UltraCheckEditorSelectObjNoGeometry.TabIndex = 3
        Me.UltraCheckEditorSelectObjNoGeometry.Text = "Select Objects Without Geometry"
        '
        'controlHVACSubSystemSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UltraCheckEditorSelectObjNoGeometry)
        Me.Controls.Add(Me.UltraCheckEditorOn)
        Me.Controls.Add(Me.UltraOptionSetDirection)
        Me.Name = "controlInterpolate"
        Me.Size = New System.Drawing.Size(304, 285)
        CType(Me.UltraOptionSetDirection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditorOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditorSelectObjNoGeometry, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents UltraOptionSetDirection As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents UltraCheckEditorOn As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditorSelectObjNoGeometry As Infragistics.Win.UltraWinEditors.UltraCheckEditor
End Class
End Namespace
