<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGM2GeoJSON
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGM2GeoJSON))
        Me.rdSelectedLegentry = New System.Windows.Forms.RadioButton
        Me.rdSelectedFeature = New System.Windows.Forms.RadioButton
        Me.rdSelectedGeometry = New System.Windows.Forms.RadioButton
        Me.btnStartExport = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.chkIncludeZCoord = New System.Windows.Forms.CheckBox
        Me.lblDigits = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtNumDigitsAfterDecimal = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdSelectedLegentry
        '
        resources.ApplyResources(Me.rdSelectedLegentry, "rdSelectedLegentry")
        Me.rdSelectedLegentry.Checked = True
        Me.rdSelectedLegentry.Name = "rdSelectedLegentry"
        Me.rdSelectedLegentry.TabStop = True
        Me.rdSelectedLegentry.UseVisualStyleBackColor = True
        '
        'rdSelectedFeature
        '
        resources.ApplyResources(Me.rdSelectedFeature, "rdSelectedFeature")
        Me.rdSelectedFeature.Name = "rdSelectedFeature"
        Me.rdSelectedFeature.UseVisualStyleBackColor = True
        '
        'rdSelectedGeometry
        '
        resources.ApplyResources(Me.rdSelectedGeometry, "rdSelectedGeometry")
        Me.rdSelectedGeometry.Name = "rdSelectedGeometry"
        Me.rdSelectedGeometry.UseVisualStyleBackColor = True
        '
        'btnStartExport
        '
        resources.ApplyResources(Me.btnStartExport, "btnStartExport")
        Me.btnStartExport.Name = "btnStartExport"
        Me.btnStartExport.UseVisualStyleBackColor = True
        '
        'chkIncludeZCoord
        '
        resources.ApplyResources(Me.chkIncludeZCoord, "chkIncludeZCoord")
        Me.chkIncludeZCoord.Name = "chkIncludeZCoord"
        Me.chkIncludeZCoord.UseVisualStyleBackColor = True
        '
        'lblDigits
        '
        resources.ApplyResources(Me.lblDigits, "lblDigits")
        Me.lblDigits.Name = "lblDigits"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdSelectedGeometry)
        Me.GroupBox1.Controls.Add(Me.rdSelectedFeature)
        Me.GroupBox1.Controls.Add(Me.rdSelectedLegentry)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtNumDigitsAfterDecimal)
        Me.GroupBox2.Controls.Add(Me.lblDigits)
        Me.GroupBox2.Controls.Add(Me.chkIncludeZCoord)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'txtNumDigitsAfterDecimal
        '
        resources.ApplyResources(Me.txtNumDigitsAfterDecimal, "txtNumDigitsAfterDecimal")
        Me.txtNumDigitsAfterDecimal.Name = "txtNumDigitsAfterDecimal"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmGM2GeoJSON
        '
        Me.AcceptButton = Me.btnStartExport
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnStartExport)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGM2GeoJSON"
        Me.ShowInTaskbar = False
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rdSelectedLegentry As System.Windows.Forms.RadioButton
    Friend WithEvents rdSelectedFeature As System.Windows.Forms.RadioButton
    Friend WithEvents rdSelectedGeometry As System.Windows.Forms.RadioButton
    Friend WithEvents btnStartExport As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents chkIncludeZCoord As System.Windows.Forms.CheckBox
    Friend WithEvents lblDigits As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNumDigitsAfterDecimal As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
