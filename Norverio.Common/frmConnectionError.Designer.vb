<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnectionError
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnectionError))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pibErrorSymbol = New System.Windows.Forms.PictureBox()
        Me.lblErrorMessage = New System.Windows.Forms.Label()
        Me.grpLicenseSettings = New System.Windows.Forms.GroupBox()
        Me.numTimeOut = New System.Windows.Forms.NumericUpDown()
        Me.lblTimeOut = New System.Windows.Forms.Label()
        Me.numPort = New System.Windows.Forms.NumericUpDown()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnRetry = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pibErrorSymbol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLicenseSettings.SuspendLayout()
        CType(Me.numTimeOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.pibErrorSymbol, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblErrorMessage, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.grpLicenseSettings, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.btnRetry, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'pibErrorSymbol
        '
        resources.ApplyResources(Me.pibErrorSymbol, "pibErrorSymbol")
        Me.pibErrorSymbol.Image = My.Resources.Resources.error_32
        Me.pibErrorSymbol.Name = "pibErrorSymbol"
        Me.pibErrorSymbol.TabStop = False
        '
        'lblErrorMessage
        '
        resources.ApplyResources(Me.lblErrorMessage, "lblErrorMessage")
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblErrorMessage, 3)
        Me.lblErrorMessage.Name = "lblErrorMessage"
        '
        'grpLicenseSettings
        '
        resources.ApplyResources(Me.grpLicenseSettings, "grpLicenseSettings")
        Me.TableLayoutPanel1.SetColumnSpan(Me.grpLicenseSettings, 3)
        Me.grpLicenseSettings.Controls.Add(Me.numTimeOut)
        Me.grpLicenseSettings.Controls.Add(Me.lblTimeOut)
        Me.grpLicenseSettings.Controls.Add(Me.numPort)
        Me.grpLicenseSettings.Controls.Add(Me.lblPort)
        Me.grpLicenseSettings.Controls.Add(Me.txtServerName)
        Me.grpLicenseSettings.Controls.Add(Me.lblServerName)
        Me.grpLicenseSettings.Name = "grpLicenseSettings"
        Me.grpLicenseSettings.TabStop = False
        '
        'numTimeOut
        '
        resources.ApplyResources(Me.numTimeOut, "numTimeOut")
        Me.numTimeOut.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numTimeOut.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTimeOut.Name = "numTimeOut"
        Me.numTimeOut.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblTimeOut
        '
        resources.ApplyResources(Me.lblTimeOut, "lblTimeOut")
        Me.lblTimeOut.Name = "lblTimeOut"
        '
        'numPort
        '
        resources.ApplyResources(Me.numPort, "numPort")
        Me.numPort.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numPort.Name = "numPort"
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'txtServerName
        '
        resources.ApplyResources(Me.txtServerName, "txtServerName")
        Me.txtServerName.Name = "txtServerName"
        '
        'lblServerName
        '
        resources.ApplyResources(Me.lblServerName, "lblServerName")
        Me.lblServerName.Name = "lblServerName"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnRetry
        '
        resources.ApplyResources(Me.btnRetry, "btnRetry")
        Me.btnRetry.Name = "btnRetry"
        Me.btnRetry.UseVisualStyleBackColor = True
        '
        'frmConnectionError
        '
        Me.AcceptButton = Me.btnRetry
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnectionError"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.pibErrorSymbol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLicenseSettings.ResumeLayout(False)
        Me.grpLicenseSettings.PerformLayout()
        CType(Me.numTimeOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pibErrorSymbol As System.Windows.Forms.PictureBox
    Friend WithEvents lblErrorMessage As System.Windows.Forms.Label
    Friend WithEvents grpLicenseSettings As System.Windows.Forms.GroupBox
    Friend WithEvents numPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnRetry As System.Windows.Forms.Button
    Friend WithEvents numTimeOut As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTimeOut As System.Windows.Forms.Label
End Class
