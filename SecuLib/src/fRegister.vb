' A Windows Forms dialog that enters, checks, activates and deactivates a CryptoLicensing license
' held in an mMain.CustomCryptoLicense passed in by the caller. The constructor picks the UI
' culture from mMain.isoLang, reloads any stored license and runs it through SaveLic. SaveLic is
' also the Save button handler: it sorts the typed text into a diagnostics keyword, a removal
' code, a serial or a full license code, then sets the status label and the enabled state of the
' activation buttons and tab. Online activation, offline activation and deactivation each change
' myLic and write mMain.bChecked, the shared flag the rest of the program reads as "licensed".
' Texts are English when isoLang is 1 and German otherwise.
Imports LogicNP.CryptoLicensing
Imports System.Text

Friend Class fRegister

    ''' <summary>
    ''' The caller's license object. Every handler reads and changes this same instance instead of
    ''' creating its own.
    ''' </summary>
    Private myLic As mMain.CustomCryptoLicense
    ''' <summary>
    ''' Stays False until the user enters SHOWDETAILS, then stays True while the form lives. When
    ''' True, the failure paths show a message box listing the library's status exceptions.
    ''' </summary>
    Private showLog As Boolean = False

    ''' <summary>
    ''' sName is put in front of the window title, so the default empty string gives the plain
    ''' title.
    ''' </summary>
    Friend Sub New(ByVal appLicense As mMain.CustomCryptoLicense, Optional ByVal sName As String = "")


        Dim uiLanguage As String = "en-US"
        ' Only 0 selects German culture; any other value gives en-US. The culture is changed
        ' before InitializeComponent so the designer-built controls are created under it.
        Select Case mMain.isoLang
            Case 0
                uiLanguage = "de-DE"
            Case Else
                uiLanguage = "en-US"
        End Select
        My.Application.ChangeUICulture(uiLanguage)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Application.EnableVisualStyles()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        myLic = appLicense

        ' When a stored license loads, its code is put in the text box and re-validated through
        ' SaveLic, which also sets the button states and saves it again if it is Licensed. If
        ' nothing loads, the form opens with an empty box and the designer's default control
        ' states.
        If appLicense.Load Then
            Me._sLicString.Text = myLic.LicenseCode
            SaveLic()
        End If

        ' Title text uses 1 for English and every other value for German.
        If mMain.isoLang = 1 Then
            Me.Text = sName & "Activate License"
        Else
            Me.Text = sName & "Lizenz aktivieren"
        End If
    End Sub

    ''' <summary>
    ''' Clipboard errors are swallowed, so a failed read leaves the text box unchanged. GetText
    ''' returns an empty string when the clipboard holds no text, which clears the box.
    ''' </summary>
    Private Sub _bPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bPaste.Click
        Try
            Me._sLicString.Text = My.Computer.Clipboard.GetText
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order. The diagnostics keyword comes first, before ResetStatus, so
    ''' typing it changes no license state. Then comes the fixed removal code, then the serial test,
    ''' and last the text is treated as a full license code.
    ''' </summary>
    Private Sub SaveLic()

        If Me._sLicString.Text = "SHOWDETAILS" Then
            Me._sLicString.Text = ""
            Me._lStatus.Text = "Details turned on"
            showLog = True

        Else
            ' Cleared before any check, so it only becomes True again if the Licensed branch is
            ' reached. Removal and every failure leave it False.
            mMain.bChecked = False

            ' Clears the library's cached status so Status is evaluated fresh for the new code.
            myLic.ResetStatus()
            ' A fixed code string removes the stored license. It leaves the text box, the buttons
            ' and the tab as they are.
            If Me._sLicString.Text = "tz478h924g89h24gh7h78h24g5g6gdwf" Then
                myLic.Remove()
                If mMain.isoLang = 1 Then
                    Me._lStatus.Text = "Your license has been removed"
                Else
                    Me._lStatus.Text = "Ihre Lizenz wurde entfernt"
                End If
            Else

                ' A serial cannot be validated here, so it is not assigned to LicenseCode. The
                ' machine code is shown and the activation controls are enabled instead.
                If CryptoLicense.IsSerial(_sLicString.Text.ToString) Then
                    If mMain.isoLang = 1 Then
                        Me._lStatus.Text = "Your license has to be activated online"

                    Else
                        Me._lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
                    End If
                    ' The library returns the machine code as Base64, which is turned into Base32
                    ' for display. _bCopy copies this field.
                    Me._tHardwareKey.Text = myLic.Base64StringToBase32String(myLic.GetLocalMachineCodeAsString)
                    Me._bDeactivate.Enabled = False
                    Me._bOfflineDeActivate.Enabled = False
                    Me._bOfflineActivate.Enabled = True
                    Me._bActivate.Enabled = True
                    Me.TabControl1.Enabled = True

                Else
                    ' The tab is disabled by default on this path. Only the branches that need
                    ' activation, and the single-license branches, enable it again.
                    Me.TabControl1.Enabled = False

                    Try
                        ' A malformed code can throw here. The Catch below then reports the
                        ' license as not valid.
                        myLic.LicenseCode = Me._sLicString.Text


                        ' Checked before Status: a license with an activation limit gets the same
                        ' "activate online" UI as a serial and is not saved here.
                        If myLic.HasMaxActivations Then
                            If mMain.isoLang = 1 Then
                                Me._lStatus.Text = "Your license has to be activated online"

                            Else
                                Me._lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
                            End If


                            Me._tHardwareKey.Text = myLic.Base64StringToBase32String(myLic.GetLocalMachineCodeAsString)
                            Me._bDeactivate.Enabled = False
                            Me._bOfflineDeActivate.Enabled = False
                            Me._bActivate.Enabled = True
                            Me._bOfflineActivate.Enabled = True

                            Me.TabControl1.Enabled = True
                        Else
                            ' Saved and flagged as checked before the status text is chosen, so a
                            ' later exception in the text building still leaves the license saved.
                            If myLic.Status = LicenseStatus.Licensed Then
                                myLic.Save()
                                mMain.bChecked = True

                                ' An evaluation license with neither a usage-day limit nor an
                                ' expiry date leaves the status label unchanged.
                                If myLic.IsEvaluationLicense Then
                                    If myLic.HasMaxUsageDays Then
                                        If mMain.isoLang = 1 Then
                                            ' Remaining days equal MaxUsageDays minus
                                            ' CurrentUsageDays. For example, 30 - 12 = 18 gives
                                            ' "will expire in 18 days".
                                            Me._lStatus.Text = "Your trial license will expire in " & (CInt(CShort(myLic.MaxUsageDays - myLic.CurrentUsageDays))) & " days"

                                        Else
                                            Me._lStatus.Text = "Ihre Testlizenz läuft in " & (CInt(CShort(myLic.MaxUsageDays - myLic.CurrentUsageDays))) & " Tagen ab"
                                        End If

                                    ElseIf myLic.HasDateExpires Then
                                        If mMain.isoLang = 1 Then
                                            Me._lStatus.Text = "Your trial license will expire on " & myLic.DateExpires.ToShortDateString
                                        Else
                                            Me._lStatus.Text = "Ihre Testlizenz läuft am " & myLic.DateExpires.ToShortDateString() & " ab"
                                        End If

                                    End If

                                Else
                                    If myLic.HasUserData Then
                                        ' UserData of exactly "organisation=" (no organisation
                                        ' name) is treated as a single-seat license. Otherwise the
                                        ' prefix is stripped, so "organisation=X" shows "Licensed
                                        ' to X", and the buttons are not touched.
                                        If myLic.UserData = "organisation=" Then
                                            If mMain.isoLang = 1 Then
                                                Me._lStatus.Text = "Activated single license"
                                            Else
                                                Me._lStatus.Text = "Aktivierte Einzelplatzlizenz"
                                            End If
                                            Me._bDeactivate.Enabled = True
                                            ' End state of this block: deactivate is enabled and
                                            ' both activate buttons are disabled.
                                            ' _bOfflineDeActivate is not changed.
                                            Me._bOfflineActivate.Enabled = True
                                            Me._bActivate.Enabled = False
                                            Me._bOfflineActivate.Enabled = False
                                            Me.TabControl1.Enabled = True

                                        Else
                                            If mMain.isoLang = 1 Then
                                                Me._lStatus.Text = "Licensed to " & (Replace(myLic.UserData, "organisation=", ""))
                                            Else
                                                Me._lStatus.Text = "Lizensiert für " & (Replace(myLic.UserData, "organisation=", ""))
                                            End If

                                        End If

                                    Else
                                        If mMain.isoLang = 1 Then
                                            Me._lStatus.Text = "Activated single license"
                                        Else
                                            Me._lStatus.Text = "Aktivierte Einzelplatzlizenz"
                                        End If
                                        ' Same end state as the organisation-less branch above.
                                        Me._bDeactivate.Enabled = True
                                        Me._bOfflineActivate.Enabled = True
                                        Me._bActivate.Enabled = False
                                        Me._bOfflineActivate.Enabled = False
                                        Me.TabControl1.Enabled = True

                                    End If

                                End If

                            ElseIf myLic.Status = LicenseStatus.NotActivated Then
                                ' The code is valid but not activated on this machine. Unlike the
                                ' serial and activation-limit branches, the hardware key field is
                                ' not filled here.
                                If mMain.isoLang = 1 Then
                                    Me._lStatus.Text = "Your license has to be activated online"
                                Else
                                    Me._lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
                                End If
                                Me.TabControl1.Enabled = True
                                Me._bDeactivate.Enabled = False
                                Me._bOfflineDeActivate.Enabled = False
                                Me._bActivate.Enabled = True
                                Me._bOfflineActivate.Enabled = True


                            Else
                                ' Any other status (expired, invalid and so on) lands here.
                                ' Details are shown only in diagnostics mode.
                                If showLog Then MsgBox(GetAllStatusExceptionsAsString(myLic))
                                If mMain.isoLang = 1 Then
                                    Me._lStatus.Text = "The entered license is not valid"
                                Else
                                    Me._lStatus.Text = "Die eingegebene Lizenz ist ungültig"
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' The status exceptions are appended because the thrown message alone may
                        ' not say which check failed.
                        If showLog Then MsgBox(ex.Message & vbCrLf & GetAllStatusExceptionsAsString(myLic))

                        If mMain.isoLang = 1 Then
                            Me._lStatus.Text = "The entered license is not valid"
                        Else
                            Me._lStatus.Text = "Die eingegebene Lizenz ist ungültig"
                        End If

                    End Try
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Re-runs the same validation as the constructor on whatever is in the text box.
    ''' </summary>
    Private Sub _bSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bSave.Click
        SaveLic()
    End Sub
    ''' <summary>
    ''' Goes through every LicenseStatus value and asks the license for the exception stored for it.
    ''' Each hit becomes "Name: message" ending in CrLf, and each later hit is preceded by an extra
    ''' Lf. Two hits give "A: x\r\n\nB: y\r\n". Returns an empty string when there are none.
    ''' </summary>
    Public Function GetAllStatusExceptionsAsString(ByVal license As mMain.CustomCryptoLicense) As String


        Dim values As Array = System.Enum.GetValues(GetType(LicenseStatus))

        Dim resultBuilder As New StringBuilder()
        For Each value As LicenseStatus In values
            Dim ex As Exception = license.GetStatusException(value)
            If ex IsNot Nothing Then

                If resultBuilder.Length > 0 Then
                    resultBuilder.Append(ControlChars.Lf)
                End If

                resultBuilder.Append(value.ToString())
                resultBuilder.Append(": ")
                resultBuilder.Append(ex.Message)
                resultBuilder.Append(ControlChars.CrLf)

            End If
        Next

        Return resultBuilder.ToString()

    End Function

    Private Sub _bUseProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bUseProxy.CheckedChanged
        ' The proxy fields can be edited only while the checkbox is ticked. They are read only
        ' when online activation starts.
        Me.GroupBox2.Enabled = Me._bUseProxy.Checked
    End Sub

    Private Sub _bActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bActivate.Click
        ' Disabled for the duration of the call so it cannot be clicked again. Every branch below
        ' sets it again.
        Me._bActivate.Enabled = False

        Me.Cursor = Cursors.WaitCursor
        Try


            ' The proxy values are copied into mMain's shared fields on every click, even when the
            ' proxy is off. bProxy tells whether they apply.
            mMain.bProxy = Me._bUseProxy.Checked

            mMain.sProxyAddress = Me._sProxy.Text
            mMain.sProxyPort = Me._sPort.Text
            mMain.sProxyUser = Me._sUser.Text
            mMain.sProxyPass = Me._sPass.Text

            ' The status is reset and the code re-assigned so that Status is re-evaluated for this
            ' activation attempt.
            myLic.ResetStatus()
            myLic.LicenseCode = Me._sLicString.Text

            ' On success the license is saved and only deactivation stays available.
            If myLic.Status = LicenseStatus.Licensed Then
                ' The license has been successfully activated, save the license
                myLic.Save()
                mMain.bChecked = True


                If mMain.isoLang = 1 Then
                    Me._lStatus.Text = "Your license has been successfuly acivated"
                Else
                    Me._lStatus.Text = "Ihre Lizenz wurde erfolgreich aktiviert"
                End If
                Me._bActivate.Enabled = False
                Me._bOfflineActivate.Enabled = False
                Me._bDeactivate.Enabled = True
                Me._bOfflineDeActivate.Enabled = True


            ElseIf myLic.Status = LicenseStatus.NotActivated Then
                ' The license is not activated on this computer
                If mMain.isoLang = 1 Then
                    ' All four buttons are disabled and the code box is cleared. Entering a code
                    ' again through Save is the only way back to an enabled state.
                    Me._lStatus.Text = "The license has been deactivated on this computer"
                Else
                    Me._lStatus.Text = "Die Lizenz wurde auf diesem Computer deaktiviert"

                End If
                mMain.bChecked = False

                Me._sLicString.Text = ""
                Me._bActivate.Enabled = False
                Me._bOfflineActivate.Enabled = False
                Me._bDeactivate.Enabled = False
                Me._bOfflineDeActivate.Enabled = False

            Else

                ' Provide an error, the license was not successfully activated
                If showLog Then MsgBox(myLic.Status & vbCrLf & GetAllStatusExceptionsAsString(myLic))
                ' Other outcomes re-enable both activation buttons so the user can retry. bChecked
                ' stays False.
                If mMain.isoLang = 1 Then
                    Me._lStatus.Text = "The activation failed"
                Else
                    Me._lStatus.Text = "Die Aktivierung ist fehlgeschlagen"

                End If
                mMain.bChecked = False

                Me._bActivate.Enabled = True
                Me._bOfflineActivate.Enabled = True
                Me._bDeactivate.Enabled = False
                Me._bOfflineDeActivate.Enabled = False


            End If


        Catch ex As Exception
            If showLog Then MsgBox(ex.Message & vbCrLf & GetAllStatusExceptionsAsString(myLic))

            ' An exception gets the same UI state as a failed status, so the user can retry.
            If mMain.isoLang = 1 Then
                Me._lStatus.Text = "The activation failed"
            Else
                Me._lStatus.Text = "Die Aktivierung ist fehlgeschlagen"

            End If
            mMain.bChecked = False

            Me._bActivate.Enabled = True
            Me._bOfflineActivate.Enabled = True
            Me._bDeactivate.Enabled = False
            Me._bOfflineDeActivate.Enabled = False

        Finally

            ' Restores the cursor on every path, including after an exception.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Deactivate returns a string, and a non-empty result is taken as success. An empty result
    ''' counts as failure and keeps both deactivate buttons enabled for a retry.
    ''' </summary>
    Private Sub _bDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bDeactivate.Click
        Me._bActivate.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        If myLic.Deactivate <> "" Then
            ' Clears the cached status so later checks no longer see the deactivated license as
            ' Licensed.
            myLic.ResetStatus()
            If mMain.isoLang = 1 Then
                Me._lStatus.Text = "The license has been deactivated"
            Else
                Me._lStatus.Text = "Die Lizenz wurde deaktiviert"
            End If
            Me._sLicString.Text = ""
            mMain.bChecked = False
            Me._bActivate.Enabled = True
            Me._bOfflineActivate.Enabled = True
            Me._bDeactivate.Enabled = False
            Me._bOfflineDeActivate.Enabled = False
            ' After deactivation the code box is empty and the tab is locked, so a new code must
            ' pass through Save first.
            Me.TabControl1.Enabled = False

        Else
            If mMain.isoLang = 1 Then
                Me._lStatus.Text = "The deactivation failed"
            Else
                Me._lStatus.Text = "Die Deaktivierung ist fehlgeschlagen"
            End If
            Me._bActivate.Enabled = False
            Me._bOfflineActivate.Enabled = False
            Me._bDeactivate.Enabled = True
            Me._bOfflineDeActivate.Enabled = True

        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub _bOfflineActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bOfflineActivate.Click
        ' An empty activation key does nothing: no state changes and no message.
        If _tActivationKey.Text <> "" Then
            ' The offline activation key replaces the current license code, and its Status decides
            ' the outcome below.
            myLic.LicenseCode = Me._tActivationKey.Text

            Try

                If myLic.Status = LicenseStatus.Licensed Then
                    ' The license has been successfully activated, save the license
                    myLic.Save()
                    mMain.bChecked = True

                    If mMain.isoLang = 1 Then
                        Me._lStatus.Text = "Your license has been successfuly acivated"
                    Else
                        Me._lStatus.Text = "Ihre Lizenz wurde erfolgreich aktiviert"
                    End If
                    ' On success the key field is cleared and the activation tab is locked.
                    Me._tActivationKey.Text = ""
                    mMain.bChecked = True
                    Me.TabControl1.Enabled = False
                    Me._bActivate.Enabled = False
                    Me._bOfflineActivate.Enabled = False
                    Me._bDeactivate.Enabled = True
                    Me._bOfflineDeActivate.Enabled = True


                ElseIf myLic.Status = LicenseStatus.NotActivated Then
                    ' The license is not activated on this computer
                    If mMain.isoLang = 1 Then
                        Me._lStatus.Text = "The license has been deactivated on this computer"
                    Else
                        Me._lStatus.Text = "Die Lizenz wurde auf diesem Computer deaktiviert"

                    End If
                    mMain.bChecked = False

                    ' The key field is cleared and all four buttons are disabled, the same end
                    ' state as the online NotActivated case.
                    Me._tActivationKey.Text = ""
                    Me._bActivate.Enabled = False
                    Me._bOfflineActivate.Enabled = False
                    Me._bDeactivate.Enabled = False
                    Me._bOfflineDeActivate.Enabled = False

                Else
                    ' Provide an error, the license was not successfully activated
                    If mMain.isoLang = 1 Then
                        Me._lStatus.Text = "The activation failed"
                    Else
                        Me._lStatus.Text = "Die Aktivierung ist fehlgeschlagen"

                    End If
                    mMain.bChecked = False

                    Me._bActivate.Enabled = True
                    Me._bOfflineActivate.Enabled = True
                    Me._bDeactivate.Enabled = False
                    Me._bOfflineDeActivate.Enabled = False


                End If


            Catch ex As Exception
                ' Shows no details even in diagnostics mode, unlike the online path.
                If mMain.isoLang = 1 Then
                    Me._lStatus.Text = "The activation failed"
                Else
                    Me._lStatus.Text = "Die Aktivierung ist fehlgeschlagen"

                End If
                mMain.bChecked = False

                Me._bActivate.Enabled = True
                Me._bOfflineActivate.Enabled = True
                Me._bDeactivate.Enabled = False
                Me._bOfflineDeActivate.Enabled = False

            End Try

        End If
    End Sub

    Private Sub _bCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bCopy.Click
        Try
            ' Clipboard.SetText throws on an empty string, so an empty hardware key, or any
            ' clipboard error, is swallowed and the clipboard is left unchanged.
            My.Computer.Clipboard.SetText(_tHardwareKey.Text)
        Catch ex As Exception

        End Try
    End Sub
End Class
