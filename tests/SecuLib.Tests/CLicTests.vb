Imports Xunit

''' <summary>
''' cLic's rules with the licence stand-in, which refuses every code.
''' </summary>
Public Class CLicTests
    Inherits StoreTest

    ''' <summary>
    ''' A fresh cLic per call keeps the two results independent: 1304 is accepted and 9999 is not,
    ''' so Init's return tells known product codes from unknown ones.
    ''' </summary>
    <Fact>
    Public Sub Init_KnowsOnlyTheListedProductCodes()
        Assert.True(New cLic().Init(1304, 1))
        Assert.False(New cLic().Init(9999, 1))
    End Sub

    <Fact>
    Public Sub Init_StoresTheTrialCode_WhichIsRefused()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        Assert.Equal(TrialCode1304, lic.Key())

        ' A second instance on the same per-test store reads back the same trial code, yet Check
        ' still refuses it.
        Dim again As New cLic()
        again.Init(1304, 1)
        Assert.Equal(TrialCode1304, again.Key())
        Assert.False(again.Check())
    End Sub

    ''' <summary>
    ''' The second Init argument picks the language: 1 gives the English status text, 0 the German
    ''' one.
    ''' </summary>
    <Theory>
    <InlineData(1, "Your trial license has expired")>
    <InlineData(0, "Ihre Testlizenz ist abgelaufen")>
    Public Sub Status_OfTheRefusedTrial(ByVal iso As Byte, ByVal expected As String)
        Dim lic As New cLic()
        lic.Init(1304, iso)
        Assert.Equal(expected, lic.Status())
    End Sub

    <Fact>
    Public Sub Activate_RejectsEmptyAndRefusedCodes_AndStoresNone()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        Assert.False(lic.Activate(""))
        Assert.False(lic.Activate("SGVsbG8gbGljZW5jZSBjb2RlIQ=="))

        ' Reading the key through a new instance shows that neither rejected code replaced the
        ' stored trial code.
        Dim again As New cLic()
        again.Init(1304, 1)
        Assert.Equal(TrialCode1304, again.Key())
    End Sub

    <Fact>
    Public Sub Remove_OnlyWithTheExactRemovalString()
        Dim lic As New cLic()
        lic.Init(1304, 1)
        ' Remove compares case-sensitively: the lower-case string fails and leaves the key, while
        ' the exact one clears it to an empty string.
        Assert.False(lic.Remove("removal_key_placeholder"))
        Assert.Equal(TrialCode1304, lic.Key())
        Assert.True(lic.Remove("REMOVAL_KEY_PLACEHOLDER"))
        Assert.Equal("", lic.Key())
    End Sub

    <Fact>
    Public Sub Register_Internal_ChecksWithoutDialog_AndKeepsTheFailingStatus()
        Dim lic As New cLic()
        ' With True as third Init argument, Register runs without a modal dialog, so no Drive is
        ' needed, and licStatus keeps the reason the check failed.
        lic.Init(1304, 1, True)
        Assert.False(lic.Register("SGVsbG8gbGljZW5jZSBjb2RlIQ=="))
        Assert.Equal("InvalidSignature", lic.licStatus)
    End Sub

    <Fact>
    Public Sub Details_OfARefusedLicence_AndBeforeInit()
        ' A refused licence reports no licensee, no trial, no feature and edition 0.
        Dim lic As New cLic()
        lic.Init(1304, 1)
        Assert.Equal("", lic.Info())
        Assert.False(lic.Trial())
        Assert.False(lic.Feature())
        Assert.Equal(0, lic.Edition())

        ' Without Init every query fails inside; an unknown state counts as a trial and as unlicensed.
        Dim none As New cLic()
        Assert.True(none.Trial())
        Assert.False(none.Check())
        Assert.Equal("", none.Key())
        Assert.Equal("", none.Info())
        Assert.Equal(0, none.Edition())
    End Sub

End Class
