Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Telmevio.Licensing
Imports Xunit

''' <summary>
''' The fRegister dialog under Xvfb, opened the way the programs open it.
''' </summary>
Public Class RegisterTests
    Inherits StoreTest

    ''' <summary>
    ''' A code the licence check refuses, used both as a typed licence and as an offline activation
    ''' key.
    ''' </summary>
    Private Const RefusedCode As String = "SGVsbG8gbGljZW5jZSBjb2RlIQ=="
    ''' <summary>
    ''' Saving a serial in this format leads only to a request for online activation, which the
    ''' later tests use to reach the activation controls.
    ''' </summary>
    Private Const Serial As String = "ABCD-EFGH-1234-5678"

    <Fact>
    Public Sub License_AsTheConsoleProgramUsesIt_IsNotLicensed()
        ' License passes language 1 to Init, so the status text is the English one.
        Dim lic As New License(1304)
        Assert.False(lic.IsLicensed(Nothing))
        Assert.Equal("", lic.LicensedTo)
        Assert.Equal("Your trial license has expired", lic.Status)
    End Sub

    <Fact>
    Public Sub ShowRegistrationWindow_RefusesTheStoredAndAnEnteredCode()
        Dim lic As New License(1304)
        ' The dialog opens with the stored trial code in the entry box and its refusal already
        ' shown. Clearing the label first makes the later assertion prove that the save click
        ' wrote the message again.
        Drive(AddressOf lic.ShowRegistrationWindow,
            Sub(dialog)
                Assert.Equal("MailRobot - Activate License", dialog.Text)
                Assert.Equal(TrialCode1304, Ctl(Of TextBox)(dialog, "_sLicString").Text)
                Assert.Equal("The entered license is not valid", Ctl(Of Label)(dialog, "_lStatus").Text)
                Ctl(Of Label)(dialog, "_lStatus").Text = ""
                Ctl(Of TextBox)(dialog, "_sLicString").Text = RefusedCode
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                Assert.Equal("The entered license is not valid", Ctl(Of Label)(dialog, "_lStatus").Text)
            End Sub)
        ' After the dialog closes, nothing entered has made the product licensed.
        Assert.False(lic.IsLicensed(Nothing))
    End Sub

    <Fact>
    Public Sub GermanTexts_WithIsoLang0()
        Dim lic As New cLic()
        lic.Init(1304, 0)
        ' With language 0, both the title and the refusal message are German.
        Drive(Sub() lic.Register(),
            Sub(dialog)
                Assert.Equal("MailRobot - Lizenz aktivieren", dialog.Text)
                Assert.Equal("Die eingegebene Lizenz ist ungültig", Ctl(Of Label)(dialog, "_lStatus").Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DetailsKeyword_TurnsOnDetails_AndIsNotKept()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        ' A text passed to Register is placed in the entry box. Saving this keyword switches
        ' details on and empties the box, so it is not stored as a licence.
        Drive(Sub() lic.Register("SHOWDETAILS"),
            Sub(dialog)
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                Assert.Equal("Details turned on", Ctl(Of Label)(dialog, "_lStatus").Text)
                Assert.Equal("", Ctl(Of TextBox)(dialog, "_sLicString").Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub RemovalString_RemovesTheStoredLicence()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        ' The removal string also works from the dialog, and the key is read after the dialog has
        ' closed to show that the stored licence is gone.
        Drive(Sub() lic.Register("tz478h924g89h24gh7h78h24g5g6gdwf"),
            Sub(dialog)
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                Assert.Equal("Your license has been removed", Ctl(Of Label)(dialog, "_lStatus").Text)
            End Sub)
        Assert.Equal("", lic.Key())
    End Sub

    <Fact>
    Public Sub ProxyFields_FollowTheCheckBox()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        ' Saving the serial first brings the dialog to activation, where the proxy group box is
        ' enabled only while the proxy check box is ticked.
        Drive(Sub() lic.Register(Serial),
            Sub(dialog)
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                Dim proxy As GroupBox = Ctl(Of GroupBox)(dialog, "GroupBox2")
                Assert.False(proxy.Enabled)
                Ctl(Of CheckBox)(dialog, "_bUseProxy").Checked = True
                Assert.True(proxy.Enabled)
                Ctl(Of CheckBox)(dialog, "_bUseProxy").Checked = False
                Assert.False(proxy.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub Serial_NeedsOnlineActivation_WhichFailsOnlineAndOffline()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        Dim registered As Boolean = True
        ' registered starts as True, so the final assertion shows that Register really returned
        ' False rather than the value staying untouched.
        Drive(Sub() registered = lic.Register(Serial),
            Sub(dialog)
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                Assert.Equal("Your license has to be activated online", Ctl(Of Label)(dialog, "_lStatus").Text)
                ' The hardware key is 26 characters from the Base32 alphabet, A to Z and 2 to 7.
                Assert.Matches(New Regex("^[A-Z2-7]{26}$"), Ctl(Of TextBox)(dialog, "_tHardwareKey").Text)

                Ctl(Of CheckBox)(dialog, "_bUseProxy").Checked = True
                ' Online activation through a proxy on the local machine ends with the general
                ' activation error.
                Ctl(Of TextBox)(dialog, "_sProxy").Text = "127.0.0.1"
                Ctl(Of TextBox)(dialog, "_sPort").Text = "3128"
                Ctl(Of Button)(dialog, "_bActivate").PerformClick()
                Assert.Equal("The activation failed", Ctl(Of Label)(dialog, "_lStatus").Text)

                ' The label is cleared so that the offline path must set its own message. The
                ' second tab is selected as a user would before entering the refused key.
                Ctl(Of Label)(dialog, "_lStatus").Text = ""
                Ctl(Of TabControl)(dialog, "TabControl1").SelectedIndex = 1
                Ctl(Of TextBox)(dialog, "_tActivationKey").Text = RefusedCode
                Ctl(Of Button)(dialog, "_bOfflineActivate").PerformClick()
                Assert.Equal("The activation failed", Ctl(Of Label)(dialog, "_lStatus").Text)
            End Sub)
        Assert.False(registered)
    End Sub

    <Fact>
    Public Sub CopyAndPaste_CarryTheMachineCodeThroughTheClipboard()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        Drive(Sub() lic.Register(Serial),
            Sub(dialog)
                Ctl(Of Button)(dialog, "_bSave").PerformClick()
                ' Copy puts the hardware key on the clipboard and Paste writes it into the licence
                ' entry, so equal texts show that both buttons go through the clipboard.
                Ctl(Of TabControl)(dialog, "TabControl1").SelectedIndex = 1
                Ctl(Of Button)(dialog, "_bCopy").PerformClick()
                Ctl(Of Button)(dialog, "_bPaste").PerformClick()
                Assert.Equal(Ctl(Of TextBox)(dialog, "_tHardwareKey").Text, Ctl(Of TextBox)(dialog, "_sLicString").Text)
            End Sub)
    End Sub

End Class
