Namespace PWLicenseManager_Lib
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseForm))
        Me.CloseButton1 = New System.Windows.Forms.Button()
        Me.CustomLicControl = New PWLicenseManager_Lib.LicenseControl()
        Me.SuspendLayout()
        '
        'CloseButton1
        '
        resources.ApplyResources(Me.CloseButton1, "CloseButton1")
        Me.CloseButton1.Name = "CloseButton1"
        Me.CloseButton1.UseVisualStyleBackColor = True
        '
        'CustomLicControl
        '
        resources.ApplyResources(Me.CustomLicControl, "CustomLicControl")
        Me.CustomLicControl.BackColor = System.Drawing.Color.White
        Me.CustomLicControl.Name = "CustomLicControl"
        '
        'LicenseForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CloseButton1)
        Me.Controls.Add(Me.CustomLicControl)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "LicenseForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CloseButton1 As System.Windows.Forms.Button
    Friend WithEvents CustomLicControl As LicenseControl
End Class
End Namespace
