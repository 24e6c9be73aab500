<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cboPatches = New System.Windows.Forms.ComboBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnApply = New System.Windows.Forms.Button
        Me.lnkAbout = New System.Windows.Forms.LinkLabel
        Me.btnRestore = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cboPatches
        '
        Me.cboPatches.AccessibleDescription = Nothing
        Me.cboPatches.AccessibleName = Nothing
        resources.ApplyResources(Me.cboPatches, "cboPatches")
        Me.cboPatches.BackgroundImage = Nothing
        Me.cboPatches.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPatches.Font = Nothing
        Me.cboPatches.FormattingEnabled = True
        Me.cboPatches.Name = "cboPatches"
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = Nothing
        Me.btnClose.AccessibleName = Nothing
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackgroundImage = Nothing
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = Nothing
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleDescription = Nothing
        Me.lblStatus.AccessibleName = Nothing
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Font = Nothing
        Me.lblStatus.Name = "lblStatus"
        '
        'btnApply
        '
        Me.btnApply.AccessibleDescription = Nothing
        Me.btnApply.AccessibleName = Nothing
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.BackgroundImage = Nothing
        Me.btnApply.Font = Nothing
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'lnkAbout
        '
        Me.lnkAbout.AccessibleDescription = Nothing
        Me.lnkAbout.AccessibleName = Nothing
        resources.ApplyResources(Me.lnkAbout, "lnkAbout")
        Me.lnkAbout.Font = Nothing
        Me.lnkAbout.Name = "lnkAbout"
        Me.lnkAbout.TabStop = True
        '
        'btnRestore
        '
        Me.btnRestore.AccessibleDescription = Nothing
        Me.btnRestore.AccessibleName = Nothing
        resources.ApplyResources(Me.btnRestore, "btnRestore")
        Me.btnRestore.BackgroundImage = Nothing
        Me.btnRestore.Font = Nothing
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.lnkAbout)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.cboPatches)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboPatches As System.Windows.Forms.ComboBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents lnkAbout As System.Windows.Forms.LinkLabel
    Friend WithEvents btnRestore As System.Windows.Forms.Button

End Class
