Namespace PWLicenseManager_Lib
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseControl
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseControl))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.LabelUsername = New System.Windows.Forms.Label()
        Me.LabelHostPort = New System.Windows.Forms.Label()
        Me.PasswordTextBox1 = New System.Windows.Forms.TextBox()
        Me.UsernameTextBox1 = New System.Windows.Forms.TextBox()
        Me.ProxyPortTextBox1 = New System.Windows.Forms.TextBox()
        Me.ProxyHostTextBox1 = New System.Windows.Forms.TextBox()
        Me.UseProxyCheckBox1 = New System.Windows.Forms.CheckBox()
        Me.ReturnLicButton1 = New System.Windows.Forms.Button()
        Me.ActivateLicButton1 = New System.Windows.Forms.Button()
        Me.ReportLabel1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DefaultDNSButton1 = New System.Windows.Forms.Button()
        Me.DefaultIPButton1 = New System.Windows.Forms.Button()
        Me.SaveIPButton1 = New System.Windows.Forms.Button()
        Me.ServerIPTextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btn_Register = New System.Windows.Forms.Button()
        Me.SWXSerialTextBox = New System.Windows.Forms.TextBox()
        Me.pictureBoxHelp = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.VersionLabel1 = New System.Windows.Forms.Label()
        Me.ProductNameLabel1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LayoutInUseLicsLabel1 = New System.Windows.Forms.Label()
        Me.LayoutTotalLicsLabel11 = New System.Windows.Forms.Label()
        Me.StatusLabel1 = New System.Windows.Forms.Label()
        Me.InUseLicsLabel1 = New System.Windows.Forms.Label()
        Me.TotalLicsLabel1 = New System.Windows.Forms.Label()
        Me.PanelHint = New System.Windows.Forms.Panel()
        Me.ButtonVersenden = New System.Windows.Forms.Button()
        Me.TextBoxFirma = New System.Windows.Forms.TextBox()
        Me.LabelFirma = New System.Windows.Forms.Label()
        Me.TextBoxEMail = New System.Windows.Forms.TextBox()
        Me.LabelEMail = New System.Windows.Forms.Label()
        Me.TextBoxVornameNachname = New System.Windows.Forms.TextBox()
        Me.LabelInfoRegister = New System.Windows.Forms.Label()
        Me.LabelVornameNachname = New System.Windows.Forms.Label()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.ButtonCloseHint = New System.Windows.Forms.Button()
        Me.LabelNoLicense = New System.Windows.Forms.Label()
        Me.CheckBoxDontShowThisAgain = New System.Windows.Forms.CheckBox()
        Me.LabelWhatToDo = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.panel_head = New System.Windows.Forms.Panel()
        Me.lb_subtitle = New System.Windows.Forms.Label()
        Me.panel_topline = New System.Windows.Forms.Panel()
        Me.panel_foot = New System.Windows.Forms.Panel()
        Me.panel_bottomline = New System.Windows.Forms.Panel()
        Me.panel_content = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.MACAdrTextBox1 = New System.Windows.Forms.TextBox()
        Me.label_versionInfo = New System.Windows.Forms.Label()
        Me.btn_checkUpdate = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.pictureBoxHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.PanelHint.SuspendLayout()
        Me.panel_head.SuspendLayout()
        Me.panel_foot.SuspendLayout()
        Me.panel_content.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.LabelPassword)
        Me.GroupBox1.Controls.Add(Me.LabelUsername)
        Me.GroupBox1.Controls.Add(Me.LabelHostPort)
        Me.GroupBox1.Controls.Add(Me.PasswordTextBox1)
        Me.GroupBox1.Controls.Add(Me.UsernameTextBox1)
        Me.GroupBox1.Controls.Add(Me.ProxyPortTextBox1)
        Me.GroupBox1.Controls.Add(Me.ProxyHostTextBox1)
        Me.GroupBox1.Controls.Add(Me.UseProxyCheckBox1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'LabelPassword
        '
        resources.ApplyResources(Me.LabelPassword, "LabelPassword")
        Me.LabelPassword.Name = "LabelPassword"
        '
        'LabelUsername
        '
        resources.ApplyResources(Me.LabelUsername, "LabelUsername")
        Me.LabelUsername.Name = "LabelUsername"
        '
        'LabelHostPort
        '
        resources.ApplyResources(Me.LabelHostPort, "LabelHostPort")
        Me.LabelHostPort.Name = "LabelHostPort"
        '
        'PasswordTextBox1
        '
        resources.ApplyResources(Me.PasswordTextBox1, "PasswordTextBox1")
        Me.PasswordTextBox1.Name = "PasswordTextBox1"
        Me.PasswordTextBox1.UseSystemPasswordChar = True
        '
        'UsernameTextBox1
        '
        resources.ApplyResources(Me.UsernameTextBox1, "UsernameTextBox1")
        Me.UsernameTextBox1.Name = "UsernameTextBox1"
        '
        'ProxyPortTextBox1
        '
        resources.ApplyResources(Me.ProxyPortTextBox1, "ProxyPortTextBox1")
        Me.ProxyPortTextBox1.Name = "ProxyPortTextBox1"
        '
        'ProxyHostTextBox1
        '
        resources.ApplyResources(Me.ProxyHostTextBox1, "ProxyHostTextBox1")
        Me.ProxyHostTextBox1.Name = "ProxyHostTextBox1"
        '
        'UseProxyCheckBox1
        '
        resources.ApplyResources(Me.UseProxyCheckBox1, "UseProxyCheckBox1")
        Me.UseProxyCheckBox1.Name = "UseProxyCheckBox1"
        Me.UseProxyCheckBox1.UseVisualStyleBackColor = True
        '
        'ReturnLicButton1
        '
        Me.ReturnLicButton1.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.ReturnLicButton1, "ReturnLicButton1")
        Me.ReturnLicButton1.Name = "ReturnLicButton1"
        Me.ReturnLicButton1.UseVisualStyleBackColor = True
        '
        'ActivateLicButton1
        '
        Me.ActivateLicButton1.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.ActivateLicButton1, "ActivateLicButton1")
        Me.ActivateLicButton1.Name = "ActivateLicButton1"
        Me.ActivateLicButton1.UseVisualStyleBackColor = True
        '
        'ReportLabel1
        '
        Me.ReportLabel1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ReportLabel1, "ReportLabel1")
        Me.ReportLabel1.Name = "ReportLabel1"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.DefaultDNSButton1)
        Me.GroupBox2.Controls.Add(Me.DefaultIPButton1)
        Me.GroupBox2.Controls.Add(Me.SaveIPButton1)
        Me.GroupBox2.Controls.Add(Me.ServerIPTextBox1)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'DefaultDNSButton1
        '
        Me.DefaultDNSButton1.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.DefaultDNSButton1, "DefaultDNSButton1")
        Me.DefaultDNSButton1.Name = "DefaultDNSButton1"
        Me.DefaultDNSButton1.UseVisualStyleBackColor = True
        '
        'DefaultIPButton1
        '
        Me.DefaultIPButton1.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.DefaultIPButton1, "DefaultIPButton1")
        Me.DefaultIPButton1.Name = "DefaultIPButton1"
        Me.DefaultIPButton1.UseVisualStyleBackColor = True
        '
        'SaveIPButton1
        '
        Me.SaveIPButton1.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.SaveIPButton1, "SaveIPButton1")
        Me.SaveIPButton1.Name = "SaveIPButton1"
        Me.SaveIPButton1.UseVisualStyleBackColor = True
        '
        'ServerIPTextBox1
        '
        resources.ApplyResources(Me.ServerIPTextBox1, "ServerIPTextBox1")
        Me.ServerIPTextBox1.Name = "ServerIPTextBox1"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.btn_Register)
        Me.GroupBox3.Controls.Add(Me.SWXSerialTextBox)
        Me.GroupBox3.Controls.Add(Me.pictureBoxHelp)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.LinkLabel1)
        Me.GroupBox3.Controls.Add(Me.VersionLabel1)
        Me.GroupBox3.Controls.Add(Me.ProductNameLabel1)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.LinkLabel3)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'btn_Register
        '
        Me.btn_Register.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.btn_Register, "btn_Register")
        Me.btn_Register.Name = "btn_Register"
        Me.btn_Register.UseVisualStyleBackColor = True
        '
        'SWXSerialTextBox
        '
        Me.SWXSerialTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.SWXSerialTextBox, "SWXSerialTextBox")
        Me.SWXSerialTextBox.Name = "SWXSerialTextBox"
        Me.SWXSerialTextBox.ReadOnly = True
        '
        'pictureBoxHelp
        '
        resources.ApplyResources(Me.pictureBoxHelp, "pictureBoxHelp")
        Me.pictureBoxHelp.BackColor = System.Drawing.Color.Transparent
        Me.pictureBoxHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pictureBoxHelp.Name = "pictureBoxHelp"
        Me.pictureBoxHelp.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'LinkLabel1
        '
        resources.ApplyResources(Me.LinkLabel1, "LinkLabel1")
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.TabStop = True
        '
        'VersionLabel1
        '
        resources.ApplyResources(Me.VersionLabel1, "VersionLabel1")
        Me.VersionLabel1.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel1.Name = "VersionLabel1"
        '
        'ProductNameLabel1
        '
        resources.ApplyResources(Me.ProductNameLabel1, "ProductNameLabel1")
        Me.ProductNameLabel1.BackColor = System.Drawing.Color.Transparent
        Me.ProductNameLabel1.Name = "ProductNameLabel1"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Name = "Label7"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Name = "Label5"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Name = "Label6"
        '
        'LinkLabel3
        '
        resources.ApplyResources(Me.LinkLabel3, "LinkLabel3")
        Me.LinkLabel3.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.TabStop = True
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.LayoutInUseLicsLabel1)
        Me.GroupBox4.Controls.Add(Me.LayoutTotalLicsLabel11)
        Me.GroupBox4.Controls.Add(Me.StatusLabel1)
        Me.GroupBox4.Controls.Add(Me.InUseLicsLabel1)
        Me.GroupBox4.Controls.Add(Me.TotalLicsLabel1)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'LayoutInUseLicsLabel1
        '
        resources.ApplyResources(Me.LayoutInUseLicsLabel1, "LayoutInUseLicsLabel1")
        Me.LayoutInUseLicsLabel1.Name = "LayoutInUseLicsLabel1"
        '
        'LayoutTotalLicsLabel11
        '
        resources.ApplyResources(Me.LayoutTotalLicsLabel11, "LayoutTotalLicsLabel11")
        Me.LayoutTotalLicsLabel11.Name = "LayoutTotalLicsLabel11"
        '
        'StatusLabel1
        '
        resources.ApplyResources(Me.StatusLabel1, "StatusLabel1")
        Me.StatusLabel1.ForeColor = System.Drawing.Color.Black
        Me.StatusLabel1.Name = "StatusLabel1"
        '
        'InUseLicsLabel1
        '
        resources.ApplyResources(Me.InUseLicsLabel1, "InUseLicsLabel1")
        Me.InUseLicsLabel1.ForeColor = System.Drawing.Color.Black
        Me.InUseLicsLabel1.Name = "InUseLicsLabel1"
        '
        'TotalLicsLabel1
        '
        resources.ApplyResources(Me.TotalLicsLabel1, "TotalLicsLabel1")
        Me.TotalLicsLabel1.ForeColor = System.Drawing.Color.Black
        Me.TotalLicsLabel1.Name = "TotalLicsLabel1"
        '
        'PanelHint
        '
        Me.PanelHint.BackColor = System.Drawing.Color.LemonChiffon
        Me.PanelHint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelHint.Controls.Add(Me.ButtonVersenden)
        Me.PanelHint.Controls.Add(Me.TextBoxFirma)
        Me.PanelHint.Controls.Add(Me.LabelFirma)
        Me.PanelHint.Controls.Add(Me.TextBoxEMail)
        Me.PanelHint.Controls.Add(Me.LabelEMail)
        Me.PanelHint.Controls.Add(Me.TextBoxVornameNachname)
        Me.PanelHint.Controls.Add(Me.LabelInfoRegister)
        Me.PanelHint.Controls.Add(Me.LabelVornameNachname)
        Me.PanelHint.Controls.Add(Me.LinkLabel2)
        Me.PanelHint.Controls.Add(Me.ButtonCloseHint)
        Me.PanelHint.Controls.Add(Me.LabelNoLicense)
        Me.PanelHint.Controls.Add(Me.CheckBoxDontShowThisAgain)
        Me.PanelHint.Controls.Add(Me.LabelWhatToDo)
        resources.ApplyResources(Me.PanelHint, "PanelHint")
        Me.PanelHint.Name = "PanelHint"
        '
        'ButtonVersenden
        '
        Me.ButtonVersenden.FlatAppearance.BorderColor = System.Drawing.Color.Maroon
        resources.ApplyResources(Me.ButtonVersenden, "ButtonVersenden")
        Me.ButtonVersenden.Name = "ButtonVersenden"
        Me.ButtonVersenden.UseVisualStyleBackColor = True
        '
        'TextBoxFirma
        '
        resources.ApplyResources(Me.TextBoxFirma, "TextBoxFirma")
        Me.TextBoxFirma.Name = "TextBoxFirma"
        '
        'LabelFirma
        '
        resources.ApplyResources(Me.LabelFirma, "LabelFirma")
        Me.LabelFirma.Name = "LabelFirma"
        '
        'TextBoxEMail
        '
        resources.ApplyResources(Me.TextBoxEMail, "TextBoxEMail")
        Me.TextBoxEMail.Name = "TextBoxEMail"
        '
        'LabelEMail
        '
        resources.ApplyResources(Me.LabelEMail, "LabelEMail")
        Me.LabelEMail.Name = "LabelEMail"
        '
        'TextBoxVornameNachname
        '
        resources.ApplyResources(Me.TextBoxVornameNachname, "TextBoxVornameNachname")
        Me.TextBoxVornameNachname.Name = "TextBoxVornameNachname"
        '
        'LabelInfoRegister
        '
        resources.ApplyResources(Me.LabelInfoRegister, "LabelInfoRegister")
        Me.LabelInfoRegister.Name = "LabelInfoRegister"
        '
        'LabelVornameNachname
        '
        resources.ApplyResources(Me.LabelVornameNachname, "LabelVornameNachname")
        Me.LabelVornameNachname.Name = "LabelVornameNachname"
        '
        'LinkLabel2
        '
        resources.ApplyResources(Me.LinkLabel2, "LinkLabel2")
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.TabStop = True
        '
        'ButtonCloseHint
        '
        resources.ApplyResources(Me.ButtonCloseHint, "ButtonCloseHint")
        Me.ButtonCloseHint.FlatAppearance.BorderSize = 0
        Me.ButtonCloseHint.Name = "ButtonCloseHint"
        Me.ButtonCloseHint.UseVisualStyleBackColor = True
        '
        'LabelNoLicense
        '
        resources.ApplyResources(Me.LabelNoLicense, "LabelNoLicense")
        Me.LabelNoLicense.Name = "LabelNoLicense"
        '
        'CheckBoxDontShowThisAgain
        '
        resources.ApplyResources(Me.CheckBoxDontShowThisAgain, "CheckBoxDontShowThisAgain")
        Me.CheckBoxDontShowThisAgain.Name = "CheckBoxDontShowThisAgain"
        Me.CheckBoxDontShowThisAgain.UseVisualStyleBackColor = True
        '
        'LabelWhatToDo
        '
        resources.ApplyResources(Me.LabelWhatToDo, "LabelWhatToDo")
        Me.LabelWhatToDo.Name = "LabelWhatToDo"
        '
        'panel_head
        '
        resources.ApplyResources(Me.panel_head, "panel_head")
        Me.panel_head.Controls.Add(Me.lb_subtitle)
        Me.panel_head.Controls.Add(Me.panel_topline)
        Me.panel_head.Name = "panel_head"
        '
        'lb_subtitle
        '
        resources.ApplyResources(Me.lb_subtitle, "lb_subtitle")
        Me.lb_subtitle.BackColor = System.Drawing.Color.Transparent
        Me.lb_subtitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.lb_subtitle.Name = "lb_subtitle"
        '
        'panel_topline
        '
        resources.ApplyResources(Me.panel_topline, "panel_topline")
        Me.panel_topline.Name = "panel_topline"
        '
        'panel_foot
        '
        resources.ApplyResources(Me.panel_foot, "panel_foot")
        Me.panel_foot.Controls.Add(Me.panel_bottomline)
        Me.panel_foot.Name = "panel_foot"
        '
        'panel_bottomline
        '
        resources.ApplyResources(Me.panel_bottomline, "panel_bottomline")
        Me.panel_bottomline.Name = "panel_bottomline"
        '
        'panel_content
        '
        resources.ApplyResources(Me.panel_content, "panel_content")
        Me.panel_content.Controls.Add(Me.PanelHint)
        Me.panel_content.Controls.Add(Me.GroupBox5)
        Me.panel_content.Controls.Add(Me.label_versionInfo)
        Me.panel_content.Controls.Add(Me.btn_checkUpdate)
        Me.panel_content.Controls.Add(Me.GroupBox3)
        Me.panel_content.Controls.Add(Me.GroupBox2)
        Me.panel_content.Controls.Add(Me.PictureBox1)
        Me.panel_content.Controls.Add(Me.ReportLabel1)
        Me.panel_content.Controls.Add(Me.GroupBox4)
        Me.panel_content.Controls.Add(Me.ReturnLicButton1)
        Me.panel_content.Controls.Add(Me.GroupBox1)
        Me.panel_content.Controls.Add(Me.ActivateLicButton1)
        Me.panel_content.Name = "panel_content"
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.MACAdrTextBox1)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'MACAdrTextBox1
        '
        resources.ApplyResources(Me.MACAdrTextBox1, "MACAdrTextBox1")
        Me.MACAdrTextBox1.Name = "MACAdrTextBox1"
        Me.MACAdrTextBox1.ReadOnly = True
        '
        'label_versionInfo
        '
        Me.label_versionInfo.BackColor = System.Drawing.Color.Transparent
        Me.label_versionInfo.ForeColor = System.Drawing.Color.DarkRed
        resources.ApplyResources(Me.label_versionInfo, "label_versionInfo")
        Me.label_versionInfo.Name = "label_versionInfo"
        '
        'btn_checkUpdate
        '
        resources.ApplyResources(Me.btn_checkUpdate, "btn_checkUpdate")
        Me.btn_checkUpdate.Name = "btn_checkUpdate"
        Me.btn_checkUpdate.UseVisualStyleBackColor = True
        '
        'LicenseControl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.panel_content)
        Me.Controls.Add(Me.panel_foot)
        Me.Controls.Add(Me.panel_head)
        Me.MinimumSize = New System.Drawing.Size(519, 400)
        Me.Name = "LicenseControl"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.pictureBoxHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.PanelHint.ResumeLayout(False)
        Me.PanelHint.PerformLayout()
        Me.panel_head.ResumeLayout(False)
        Me.panel_head.PerformLayout()
        Me.panel_foot.ResumeLayout(False)
        Me.panel_content.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents SaveIPButton1 As System.Windows.Forms.Button
    Friend WithEvents ServerIPTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents UseProxyCheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents PasswordTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents UsernameTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ProxyPortTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ProxyHostTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ReturnLicButton1 As System.Windows.Forms.Button
    Friend WithEvents ActivateLicButton1 As System.Windows.Forms.Button
    Friend WithEvents ReportLabel1 As System.Windows.Forms.Label
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents LabelUsername As System.Windows.Forms.Label
    Friend WithEvents LabelHostPort As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents VersionLabel1 As System.Windows.Forms.Label
    Friend WithEvents ProductNameLabel1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents StatusLabel1 As System.Windows.Forms.Label
    Friend WithEvents InUseLicsLabel1 As System.Windows.Forms.Label
    Friend WithEvents TotalLicsLabel1 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LayoutInUseLicsLabel1 As System.Windows.Forms.Label
    Friend WithEvents LayoutTotalLicsLabel11 As System.Windows.Forms.Label
    Friend WithEvents DefaultIPButton1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelHint As System.Windows.Forms.Panel
    Friend WithEvents LabelNoLicense As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDontShowThisAgain As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonCloseHint As System.Windows.Forms.Button
    Friend WithEvents LabelWhatToDo As System.Windows.Forms.Label
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DefaultDNSButton1 As System.Windows.Forms.Button
    Private WithEvents pictureBoxHelp As System.Windows.Forms.PictureBox
    Friend WithEvents panel_head As System.Windows.Forms.Panel
    Friend WithEvents lb_subtitle As System.Windows.Forms.Label
    Friend WithEvents panel_topline As System.Windows.Forms.Panel
    Friend WithEvents panel_foot As System.Windows.Forms.Panel
    Friend WithEvents panel_bottomline As System.Windows.Forms.Panel
    Friend WithEvents panel_content As System.Windows.Forms.Panel
    Friend WithEvents btn_checkUpdate As System.Windows.Forms.Button
    Friend WithEvents label_versionInfo As System.Windows.Forms.Label
    Friend WithEvents SWXSerialTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents MACAdrTextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btn_Register As System.Windows.Forms.Button
    Friend WithEvents TextBoxFirma As System.Windows.Forms.TextBox
    Friend WithEvents LabelFirma As System.Windows.Forms.Label
    Friend WithEvents TextBoxEMail As System.Windows.Forms.TextBox
    Friend WithEvents LabelEMail As System.Windows.Forms.Label
    Friend WithEvents TextBoxVornameNachname As System.Windows.Forms.TextBox
    Friend WithEvents LabelInfoRegister As System.Windows.Forms.Label
    Friend WithEvents LabelVornameNachname As System.Windows.Forms.Label
    Friend WithEvents ButtonVersenden As System.Windows.Forms.Button

End Class
End Namespace
