<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fRegister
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fRegister))
        Me._sLicString = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._bSave = New System.Windows.Forms.Button
        Me._lStatus = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me._bDeactivate = New System.Windows.Forms.Button
        Me._bActivate = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me._sPass = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me._sUser = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me._sPort = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me._sProxy = New System.Windows.Forms.TextBox
        Me._bUseProxy = New System.Windows.Forms.CheckBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me._bCopy = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me._tActivationKey = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me._tHardwareKey = New System.Windows.Forms.TextBox
        Me._bOfflineDeActivate = New System.Windows.Forms.Button
        Me._bOfflineActivate = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me._bPaste = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        '_sLicString
        '
        Me._sLicString.AccessibleDescription = Nothing
        Me._sLicString.AccessibleName = Nothing
        resources.ApplyResources(Me._sLicString, "_sLicString")
        Me._sLicString.BackgroundImage = Nothing
        Me._sLicString.Font = Nothing
        Me._sLicString.Name = "_sLicString"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        '_bSave
        '
        Me._bSave.AccessibleDescription = Nothing
        Me._bSave.AccessibleName = Nothing
        resources.ApplyResources(Me._bSave, "_bSave")
        Me._bSave.BackgroundImage = Nothing
        Me._bSave.Font = Nothing
        Me._bSave.Name = "_bSave"
        Me._bSave.UseVisualStyleBackColor = True
        '
        '_lStatus
        '
        Me._lStatus.AccessibleDescription = Nothing
        Me._lStatus.AccessibleName = Nothing
        resources.ApplyResources(Me._lStatus, "_lStatus")
        Me._lStatus.Font = Nothing
        Me._lStatus.Name = "_lStatus"
        '
        'TabControl1
        '
        Me.TabControl1.AccessibleDescription = Nothing
        Me.TabControl1.AccessibleName = Nothing
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.BackgroundImage = Nothing
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = Nothing
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.AccessibleDescription = Nothing
        Me.TabPage1.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.BackgroundImage = Nothing
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Font = Nothing
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me._bDeactivate)
        Me.GroupBox1.Controls.Add(Me._bActivate)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me._bUseProxy)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        '_bDeactivate
        '
        Me._bDeactivate.AccessibleDescription = Nothing
        Me._bDeactivate.AccessibleName = Nothing
        resources.ApplyResources(Me._bDeactivate, "_bDeactivate")
        Me._bDeactivate.BackgroundImage = Nothing
        Me._bDeactivate.Font = Nothing
        Me._bDeactivate.Name = "_bDeactivate"
        Me._bDeactivate.UseVisualStyleBackColor = True
        '
        '_bActivate
        '
        Me._bActivate.AccessibleDescription = Nothing
        Me._bActivate.AccessibleName = Nothing
        resources.ApplyResources(Me._bActivate, "_bActivate")
        Me._bActivate.BackgroundImage = Nothing
        Me._bActivate.Font = Nothing
        Me._bActivate.Name = "_bActivate"
        Me._bActivate.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = Nothing
        Me.GroupBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackgroundImage = Nothing
        Me.GroupBox2.Controls.Add(Me._sPass)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me._sUser)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me._sPort)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me._sProxy)
        Me.GroupBox2.Font = Nothing
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        '_sPass
        '
        Me._sPass.AccessibleDescription = Nothing
        Me._sPass.AccessibleName = Nothing
        resources.ApplyResources(Me._sPass, "_sPass")
        Me._sPass.BackgroundImage = Nothing
        Me._sPass.Font = Nothing
        Me._sPass.Name = "_sPass"
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        '_sUser
        '
        Me._sUser.AccessibleDescription = Nothing
        Me._sUser.AccessibleName = Nothing
        resources.ApplyResources(Me._sUser, "_sUser")
        Me._sUser.BackgroundImage = Nothing
        Me._sUser.Font = Nothing
        Me._sUser.Name = "_sUser"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Font = Nothing
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        '_sPort
        '
        Me._sPort.AccessibleDescription = Nothing
        Me._sPort.AccessibleName = Nothing
        resources.ApplyResources(Me._sPort, "_sPort")
        Me._sPort.BackgroundImage = Nothing
        Me._sPort.Font = Nothing
        Me._sPort.Name = "_sPort"
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        '_sProxy
        '
        Me._sProxy.AccessibleDescription = Nothing
        Me._sProxy.AccessibleName = Nothing
        resources.ApplyResources(Me._sProxy, "_sProxy")
        Me._sProxy.BackgroundImage = Nothing
        Me._sProxy.Font = Nothing
        Me._sProxy.Name = "_sProxy"
        '
        '_bUseProxy
        '
        Me._bUseProxy.AccessibleDescription = Nothing
        Me._bUseProxy.AccessibleName = Nothing
        resources.ApplyResources(Me._bUseProxy, "_bUseProxy")
        Me._bUseProxy.BackgroundImage = Nothing
        Me._bUseProxy.Font = Nothing
        Me._bUseProxy.Name = "_bUseProxy"
        Me._bUseProxy.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.AccessibleDescription = Nothing
        Me.TabPage2.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.BackgroundImage = Nothing
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Font = Nothing
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.AccessibleDescription = Nothing
        Me.GroupBox3.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackgroundImage = Nothing
        Me.GroupBox3.Controls.Add(Me._bCopy)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me._tActivationKey)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me._tHardwareKey)
        Me.GroupBox3.Controls.Add(Me._bOfflineDeActivate)
        Me.GroupBox3.Controls.Add(Me._bOfflineActivate)
        Me.GroupBox3.Font = Nothing
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        '_bCopy
        '
        Me._bCopy.AccessibleDescription = Nothing
        Me._bCopy.AccessibleName = Nothing
        resources.ApplyResources(Me._bCopy, "_bCopy")
        Me._bCopy.BackgroundImage = Nothing
        Me._bCopy.Font = Nothing
        Me._bCopy.Image = My.Resources.CopyHS
        Me._bCopy.Name = "_bCopy"
        Me._bCopy.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AccessibleDescription = Nothing
        Me.Label11.AccessibleName = Nothing
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Font = Nothing
        Me.Label11.Name = "Label11"
        '
        '_tActivationKey
        '
        Me._tActivationKey.AccessibleDescription = Nothing
        Me._tActivationKey.AccessibleName = Nothing
        resources.ApplyResources(Me._tActivationKey, "_tActivationKey")
        Me._tActivationKey.BackgroundImage = Nothing
        Me._tActivationKey.Font = Nothing
        Me._tActivationKey.Name = "_tActivationKey"
        '
        'Label10
        '
        Me.Label10.AccessibleDescription = Nothing
        Me.Label10.AccessibleName = Nothing
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Font = Nothing
        Me.Label10.Name = "Label10"
        '
        '_tHardwareKey
        '
        Me._tHardwareKey.AccessibleDescription = Nothing
        Me._tHardwareKey.AccessibleName = Nothing
        resources.ApplyResources(Me._tHardwareKey, "_tHardwareKey")
        Me._tHardwareKey.BackColor = System.Drawing.SystemColors.Window
        Me._tHardwareKey.BackgroundImage = Nothing
        Me._tHardwareKey.Font = Nothing
        Me._tHardwareKey.Name = "_tHardwareKey"
        Me._tHardwareKey.ReadOnly = True
        '
        '_bOfflineDeActivate
        '
        Me._bOfflineDeActivate.AccessibleDescription = Nothing
        Me._bOfflineDeActivate.AccessibleName = Nothing
        resources.ApplyResources(Me._bOfflineDeActivate, "_bOfflineDeActivate")
        Me._bOfflineDeActivate.BackgroundImage = Nothing
        Me._bOfflineDeActivate.Font = Nothing
        Me._bOfflineDeActivate.Name = "_bOfflineDeActivate"
        Me._bOfflineDeActivate.UseVisualStyleBackColor = True
        '
        '_bOfflineActivate
        '
        Me._bOfflineActivate.AccessibleDescription = Nothing
        Me._bOfflineActivate.AccessibleName = Nothing
        resources.ApplyResources(Me._bOfflineActivate, "_bOfflineActivate")
        Me._bOfflineActivate.BackgroundImage = Nothing
        Me._bOfflineActivate.Font = Nothing
        Me._bOfflineActivate.Name = "_bOfflineActivate"
        Me._bOfflineActivate.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.AccessibleDescription = Nothing
        Me.Button1.AccessibleName = Nothing
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.BackgroundImage = Nothing
        Me.Button1.Font = Nothing
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.AccessibleDescription = Nothing
        Me.Button2.AccessibleName = Nothing
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.BackgroundImage = Nothing
        Me.Button2.Font = Nothing
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.AccessibleDescription = Nothing
        Me.GroupBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.BackgroundImage = Nothing
        Me.GroupBox4.Controls.Add(Me.TextBox1)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.TextBox2)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.TextBox3)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.TextBox4)
        Me.GroupBox4.Font = Nothing
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.AccessibleDescription = Nothing
        Me.TextBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.BackgroundImage = Nothing
        Me.TextBox1.Font = Nothing
        Me.TextBox1.Name = "TextBox1"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'TextBox2
        '
        Me.TextBox2.AccessibleDescription = Nothing
        Me.TextBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.BackgroundImage = Nothing
        Me.TextBox2.Font = Nothing
        Me.TextBox2.Name = "TextBox2"
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = Nothing
        Me.Label7.AccessibleName = Nothing
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Font = Nothing
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = Nothing
        Me.Label8.AccessibleName = Nothing
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Font = Nothing
        Me.Label8.Name = "Label8"
        '
        'TextBox3
        '
        Me.TextBox3.AccessibleDescription = Nothing
        Me.TextBox3.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox3, "TextBox3")
        Me.TextBox3.BackgroundImage = Nothing
        Me.TextBox3.Font = Nothing
        Me.TextBox3.Name = "TextBox3"
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = Nothing
        Me.Label9.AccessibleName = Nothing
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Font = Nothing
        Me.Label9.Name = "Label9"
        '
        'TextBox4
        '
        Me.TextBox4.AccessibleDescription = Nothing
        Me.TextBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox4, "TextBox4")
        Me.TextBox4.BackgroundImage = Nothing
        Me.TextBox4.Font = Nothing
        Me.TextBox4.Name = "TextBox4"
        '
        'CheckBox1
        '
        Me.CheckBox1.AccessibleDescription = Nothing
        Me.CheckBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.BackgroundImage = Nothing
        Me.CheckBox1.Font = Nothing
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        '_bPaste
        '
        Me._bPaste.AccessibleDescription = Nothing
        Me._bPaste.AccessibleName = Nothing
        resources.ApplyResources(Me._bPaste, "_bPaste")
        Me._bPaste.BackgroundImage = Nothing
        Me._bPaste.Font = Nothing
        Me._bPaste.Image = My.Resources.PasteHS
        Me._bPaste.Name = "_bPaste"
        Me._bPaste.UseVisualStyleBackColor = True
        '
        'fRegister
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me._lStatus)
        Me.Controls.Add(Me._bPaste)
        Me.Controls.Add(Me._bSave)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._sLicString)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fRegister"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _sLicString As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _bSave As System.Windows.Forms.Button
    Friend WithEvents _bPaste As System.Windows.Forms.Button
    Friend WithEvents _lStatus As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _bDeactivate As System.Windows.Forms.Button
    Friend WithEvents _bActivate As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents _sPass As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents _sUser As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents _sPort As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _sProxy As System.Windows.Forms.TextBox
    Friend WithEvents _bUseProxy As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents _tHardwareKey As System.Windows.Forms.TextBox
    Friend WithEvents _bOfflineDeActivate As System.Windows.Forms.Button
    Friend WithEvents _bOfflineActivate As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents _tActivationKey As System.Windows.Forms.TextBox
    Friend WithEvents _bCopy As System.Windows.Forms.Button
End Class
