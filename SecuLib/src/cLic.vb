' Wraps a CryptoLicensing license object for one of fifteen products, chosen by the product number
' given to Init, and turns its state into yes/no answers and English or German status text. Init
' must run first: it creates the license, sets registry storage, picks the validation key and
' index iProd, then calls Status once. Status and Check both reload the stored license and, if
' nothing loads, assign and save a built-in code for the current index before judging the license
' status. Activate and Register apply a new code, either directly or through a license service and
' the fRegister dialog, and report the outcome read back from bChecked.
Imports LogicNP.CryptoLicensing

Public Class cLic
    ''' <summary>
    ''' Created by Init and shared by every other method. Before Init it is Nothing, so calls on it
    ''' raise and land in each method's catch branch, except in Remove, whose call has no guard.
    ''' </summary>
    Private appLicense As CustomCryptoLicense
    ''' <summary>
    ''' Index 0 to 14 set by Init; Status, Check and Register branch on it to pick the built-in code
    ''' or the service address.
    ''' </summary>
    Private iProd As Integer
    ''' <summary>
    ''' When True, Register uses the internal service address and applies the code directly instead
    ''' of showing the dialog.
    ''' </summary>
    Private isInternal As Boolean = False
    ''' <summary>
    ''' Display prefix ending in " - ", handed to the registration dialog by Register.
    ''' </summary>
    Private sProduct As String = ""
    ''' <summary>
    ''' Written only by Register on the internal path, holding the library status as text when the
    ''' applied code is not accepted.
    ''' </summary>
    Public licStatus As String

    'Applikationsinitialisierung
    Public Function Init(sProd As Integer, iso As Byte, Optional Internal As Boolean = False) As Boolean
        ' Maps the external product number to index, prefix and validation key; for example 2805
        ' yields index 3. An unknown number returns False, but isInternal, isoLang and a fresh
        ' appLicense are already set by then. Any exception, including one from creating the
        ' license, also yields False.
        Try
            isInternal = Internal
            ' An isoLang of 1 selects English text in Status; every other value selects German.
            isoLang = iso
            appLicense = New CustomCryptoLicense()
            ' Must be set before Load and Save run, since they read and write this storage
            ' location.
            appLicense.StorageMode = LicenseStorageMode.ToRegistry

            Select Case sProd
                Case (1203)
                    sProduct = "MailConnect - "
                    iProd = 0
                    appLicense.ValidationKey = "AMAAMACHZXwx0WLr9sacAeN1mi4T8z48wP4t5rDP0epyTVk/Jkj9WUEDPvIc1lTRm3dgZR0DAAEAAQ=="
                Case (1810)
                    sProduct = "ArchivExplorer - "
                    iProd = 1
                    appLicense.ValidationKey = "AMAAMACxcS5DNum8ryAEDCIYEaEBADBSywR7Z0UxPk+dS9j0EDToM09k3joHTCfPngGDp7kDAAEAAQ=="
                Case (2705)
                    sProduct = "HotConnect - "
                    iProd = 2
                    appLicense.ValidationKey = "AMAAMADAPmaBg9kcjnsGKSpZ85UMKBZ40c6dm8WgENBv1x0FjXIG68v8BCMvOzSrzl0dDNEDAAEAAQ=="
                Case (2805)
                    sProduct = "BarDecoder - "
                    iProd = 3
                    appLicense.ValidationKey = "AMAAMACO0S3VEFDQymRpynGELx5G/0RjkrnX2OA4hIIeKavOYuUClBZDv99ya9joChkLrDEDAAEAAQ=="
                Case (1211)
                    sProduct = "StorageRobot - "
                    iProd = 4
                    appLicense.ValidationKey = "AMAAMACewlqRPQxkz3xmySLyzML6I+Kw5WgO+gLdd4hVSiFRwC8h690ERPQJmqxfqgesIpUDAAEAAQ=="
                Case (4711)
                    sProduct = "FileFormatIndexer - "
                    iProd = 5
                    appLicense.ValidationKey = "AMAAMACfHiUWQHpDhpoyP5jB7aIaSJxRdYhlb+0cm4jggHb9i7UfBuFvgN/mA9AuiNZIz3sDAAEAAQ=="
                Case (1304)
                    sProduct = "MailRobot - "
                    iProd = 6
                    appLicense.ValidationKey = "AMAAMACA4gtPt7uxu6Otyyeq4ZAcac5Qe+fOTJ7LJHjkFvAt4Q8LWx+eEszYFU15kp0y+1MDAAEAAQ=="
                Case (607)
                    sProduct = "SignPDF - "
                    iProd = 7
                    appLicense.ValidationKey = "AMAAMACPVo60YfUV8f1ky9Kily1Hp6g8I6dr6S1sg2oGhQj4jIJ+8dSHHi/YeIEx6rR6KzcDAAEAAQ=="
                Case (2409)
                    sProduct = "MailConnectServer - "
                    iProd = 8
                    appLicense.ValidationKey = "AMAAMACZQB4Hyx0vfRGnEduaUmHc5sB8+OR8MX8YZppJf/MhrAEXAujUCXS27oSPyrbbt40DAAEAAQ=="
                Case (3214)
                    sProduct = "StampRobot - "
                    iProd = 9
                    appLicense.ValidationKey = "AMAAMACME02beuMviVKVdFm+tznIQui+Vr2dxpar1xfJYpRsEewl99gAcqsxDZ8b5l0i220DAAEAAQ=="
                Case (2412)
                    sProduct = "OfficeConnect - "
                    iProd = 10
                    appLicense.ValidationKey = "AMAAMADirOLL9g7/QbmLFKCSeq2KE5568ZXuN260Pj4llCPrPPNbi0IVnRsWx8+WAcNSYEsDAAEAAQ=="
                Case (1402)
                    sProduct = "DocuWareExporter - "
                    iProd = 11
                    appLicense.ValidationKey = "AMAAMACGinCOU1U2JCDS/Jm3k2v1DRnH1Fw9bYPaPh6jqU4oRjnHPngL0ae9kmtpwoL6d78DAAEAAQ=="
                Case (2101)
                    sProduct = "MailBot - "
                    iProd = 12
                    appLicense.ValidationKey = "AMAAMACQHfomcjuojIVhYjpvl6jygKaYnUGZkLJkvzgAWlg/Dfs5MRIM8RQ6ukLLJsRB5RkDAAEAAQ=="
                Case (2006)
                    sProduct = "FibuConnect - "
                    iProd = 13
                    appLicense.ValidationKey = "AMAAMADB3WtehTbrKRDBuOWLKQTAkXVuxUdN1aqsa9RP6GwfjI0XJN7i49r2zB+vuM3VCUcDAAEAAQ=="
                Case (3225)
                    sProduct = "ValidationService - "
                    iProd = 14
                    appLicense.ValidationKey = "AMAAMAC36TDXC+C16EH3mnSvwgi/xF6+uf1we4HokHyohFOeEKBl6hCplu3mJH7ldgdSBPkDAAEAAQ=="
                Case Else
                    Return False
            End Select
            Try
                ' Runs once so that an empty store gets the index's built-in code saved; the
                ' returned text is discarded and any failure ignored, so Init still returns True.
                Status()
            Catch ex As Exception
            End Try

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Applikationsstatus
    Public Function Status() As String
        ' Returns text only and never throws: every exception and every unmatched branch ends in
        ' the expired message.
        Try
            ' When nothing loads from the registry, the index's built-in code is assigned and
            ' saved, and evaluation below continues with that code.
            If appLicense.Load() = False Then
                Select Case iProd
                    Case (0)
                        appLicense.LicenseCode = "FgIAABoXgD6C4cwBHgBspw9/7N/aEavgslhlKTxfda6Oxpio3jnPO8KRYN86ggwLSlVxNpP4MDPglESYxvQ="
                        appLicense.Save()
                    Case (1)
                        appLicense.LicenseCode = "FgIAACYGTlOC4cwBHgBucrHxqIehVKFProM8io2pKH+7ipx+WD3PZzFJSwk0XZkm+BRXoJjvyyIzpo14om0="
                        appLicense.Save()
                    Case (2)
                        appLicense.LicenseCode = "FgIAAAFmuCXCicwBHgA5GPrfDn+lU+2ycVrDA/QfjoHVSorbfnxIUEESOsdeZAd87qGB4WekJZt2jKY+xko="
                        appLicense.Save()
                    Case (3)
                        appLicense.LicenseCode = "FgIAAGBNo74ZJ8sBHgAsMUP/DRhHyfEiPz87mHemijDniKQqh/BquGZP9BcCqA915tK7yPIMBGFwZtJo0no="
                        appLicense.Save()
                    Case (4)
                        appLicense.LicenseCode = "FgIAAM5lRGt2mMsBHgArDItgczdVRer0qEzZNNOt8W3ZFo8G6BlfR1WC9pg+DIJEt+crcpgCkFkvhv0e8FM="
                        appLicense.Save()
                    Case (5)
                        appLicense.LicenseCode = "FgIAAIsA1Vpbf8wBHgBtBlMEKfHne3/ZXqk3anjHUgdDEgkLv5AGXB3Bi2mG6QICTaZ2oi/nV5x5UvBI9m4="
                        appLicense.Save()
                    Case (6)
                        appLicense.LicenseCode = "FgIAADfdE/N+X80BHgB13QM9hgcenSPkr2F7AGeYAbC7a8+8aG2TwS9AsHXR0zhxZ/RkzjorsInn8ZvXZQA="
                        appLicense.Save()
                    Case (7)
                        appLicense.LicenseCode = "FgIAANmlXGO8Zc4BHgAC4IsR6uK71Sp3GGt3V8+fNZTiv5S+XILHwSSV2kD/U1f/O7o1iwcpAZWQ1pe/Xnw="
                        appLicense.Save()
                    Case (8)
                        appLicense.LicenseCode = "FgIAADvzfgi2nM4BHgA4IMSi8FvHD5l1xkoHbOfKPR6mEZtYsH+9NugefgFjEIGL9gR1V2lYNbiOkDsrMLI="
                        appLicense.Save()
                    Case (9)
                        appLicense.LicenseCode = "FgIAADNtLxDRIM8BHgAGKPAsnNrS0Q2jg6Q6ZKYGS6CJ9lblnkRRcvjqYPE4diHQnIVMMjfDxXlXkaxI0M8="
                        appLicense.Save()
                    Case (10)
                        appLicense.LicenseCode = "FgIAAMkaSYhM/NEBHgBjJz0hrsvyNbyRmO1h8jRnM1gPHHWvaq6eClY7najIYWh5i7D46J0m2iIyhZ2hTTU="
                        appLicense.Save()
                    Case (11)
                        appLicense.LicenseCode = "FgIAAFg4ibGvg9IBHgAXQfWqP385F1UuCGkCA9UpjMy5ct//4lpeWExxolHunGhhZ62NoouCIJ/tQ0DdhS8="
                        appLicense.Save()
                    Case (12)
                        appLicense.LicenseCode = "FgIAANFRb66TqdMBHgBEF3/QlqZ/nJXA7xgrNfxxL1X0kNrIUNMq4P7HnwDWZH9ncwyDtOI4mqWrmT5DnVU="
                        appLicense.Save()
                    Case (13)
                        appLicense.LicenseCode = "FgIAAPVYEWeoE9QBHgBFEu3riI7V7ayuQqSxFVrEh3o5ESwrbtJch+tzoYCURCMyBEDmEn6Cwn80juNopUg="
                        appLicense.Save()
                    Case (14)
                        appLicense.LicenseCode = "FgIAAChxIy5Np9QBHgAKoG29uS9Rx92LDrsuCnR4NdPPccYYCBhvJO0iumx/nVjvvmhdDtLyj4KAvLoPS9k="
                        appLicense.Save()
                    ' An index outside 0 to 14 reports expired without touching the license.
                    Case Else
                        If isoLang = 1 Then
                            Return "Your trial license has expired"
                        Else
                            Return "Ihre Testlizenz ist abgelaufen"
                        End If
                End Select
            End If

            ' A status of 0 is the only value treated as usable; any other value gives the expired
            ' message.
            If appLicense.Status = 0 Then
                If appLicense.IsEvaluationLicense() = True Then
                    ' Remaining days are the maximum minus the days used, converted with CInt; for
                    ' example 30 and 12 give "will expire in 18 days".
                    If appLicense.HasMaxUsageDays = True Then
                        If isoLang = 1 Then
                            Return "Your trial license will expire in " & CInt(appLicense.MaxUsageDays - appLicense.CurrentUsageDays) & " days"
                        Else
                            Return "Ihre Testlizenz läuft in " & CInt(appLicense.MaxUsageDays - appLicense.CurrentUsageDays) & " Tagen ab"
                        End If
                    ElseIf appLicense.HasDateExpires = True Then
                        If isoLang = 1 Then
                            Return "Your trial license will expire on " & appLicense.DateExpires.ToShortDateString
                        Else
                            Return "Ihre Testlizenz läuft am " & appLicense.DateExpires.ToShortDateString & " ab"
                        End If
                    End If
                Else
                    If appLicense.HasUserData Then
                        ' The bare "organisation=" value with nothing after it is handled like
                        ' having no user data, giving the single-license text instead of a
                        ' licensee name.
                        If appLicense.UserData = "organisation=" Then
                            If isoLang = 1 Then
                                Return "Activated single license"
                            Else
                                Return "Aktivierte Einzelplatzlizenz"
                            End If
                        Else
                            If isoLang = 1 Then
                                Return "Licensed to " & appLicense.UserData
                            Else
                                Return "Lizensiert für " & appLicense.UserData
                            End If
                        End If
                    Else
                        If isoLang = 1 Then
                            Return "Activated single license"
                        Else
                            Return "Aktivierte Einzelplatzlizenz"
                        End If
                    End If
                End If
            Else
                If isoLang = 1 Then
                    Return "Your trial license has expired"
                Else
                    Return "Ihre Testlizenz ist abgelaufen"
                End If
            End If

        Catch ex As Exception
            ' Any failure, including appLicense not yet created by Init, reports an expired trial.
            If isoLang = 1 Then
                Return "Your trial license has expired"
            Else
                Return "Ihre Testlizenz ist abgelaufen"
            End If
        End Try

        ' Reached only for a valid evaluation license that has neither a day limit nor an end
        ' date.
        If isoLang = 1 Then
            Return "Your trial license has expired"
        Else
            Return "Ihre Testlizenz ist abgelaufen"
        End If
    End Function

    'Lizenzschlüssel anzeigen
    Public Function Key() As String
        Try
            ' Returns the code currently held, which may be a built-in code saved by Status or
            ' Check; an exception gives "".
            Return appLicense.LicenseCode
        Catch ex As Exception
            Return ""
        End Try
    End Function

    'Lizenzschlüssel löschen
    Public Function Remove(ByVal sKey As String) As Boolean
        ' Only an exact match of this fixed string removes the stored license; any other input
        ' returns False and leaves it in place.
        If sKey = "REMOVAL_KEY_PLACEHOLDER" Then
            appLicense.Remove()
            Return True
        Else
            Return False
        End If
    End Function

    'Auswerten ob Testlizenz
    Public Function Trial() As Boolean
        Try
            ' An exception counts as a trial, so failure leads callers to the restricted state.
            Return appLicense.IsEvaluationLicense()
        Catch ex As Exception
            Return True
        End Try
    End Function

    'Prüfen, ob Edition in Verwendung
    Public Function Feature() As Boolean
        Try
            ' True only when Features equals exactly 1; any other value, such as 3, gives False,
            ' as does an exception.
            If (appLicense.Features = 1) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Auswerten, welche Edition enthalten ist
    Public Function Edition() As Integer
        Try
            ' Returns the raw Features value, or 0 when none are set or on error, so callers
            ' cannot tell "no features" from a failure.
            If appLicense.HasFeatures Then
                Return appLicense.Features
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    'Applikationsstatus
    Public Function Check() As Boolean
        ' Same load-and-fallback as Status, reduced to True only for status 0. For index 2 it
        ' stores a different built-in code from the one Status stores, so which code ends up saved
        ' depends on which of the two first meets an empty store.
        Try
            If appLicense.Load() = False Then
                Select Case iProd
                    Case (0)
                        appLicense.LicenseCode = "FgIAABoXgD6C4cwBHgBspw9/7N/aEavgslhlKTxfda6Oxpio3jnPO8KRYN86ggwLSlVxNpP4MDPglESYxvQ="
                        appLicense.Save()
                    Case (1)
                        appLicense.LicenseCode = "FgIAACYGTlOC4cwBHgBucrHxqIehVKFProM8io2pKH+7ipx+WD3PZzFJSwk0XZkm+BRXoJjvyyIzpo14om0="
                        appLicense.Save()
                    Case (2)
                        appLicense.LicenseCode = "FgIAAEgDppi6FssBHgB5Drt9Q1f98BAbVteKXqpCvHmC3E5f4+8A3ZhkwYif2hZcfIAcKDHOYUR/YtruN5Q="
                        appLicense.Save()
                    Case (3)
                        appLicense.LicenseCode = "FgIAAGBNo74ZJ8sBHgAsMUP/DRhHyfEiPz87mHemijDniKQqh/BquGZP9BcCqA915tK7yPIMBGFwZtJo0no="
                        appLicense.Save()
                    Case (4)
                        appLicense.LicenseCode = "FgIAAM5lRGt2mMsBHgArDItgczdVRer0qEzZNNOt8W3ZFo8G6BlfR1WC9pg+DIJEt+crcpgCkFkvhv0e8FM="
                        appLicense.Save()
                    Case (5)
                        appLicense.LicenseCode = "FgIAAIsA1Vpbf8wBHgBtBlMEKfHne3/ZXqk3anjHUgdDEgkLv5AGXB3Bi2mG6QICTaZ2oi/nV5x5UvBI9m4="
                        appLicense.Save()
                    Case (6)
                        appLicense.LicenseCode = "FgIAADfdE/N+X80BHgB13QM9hgcenSPkr2F7AGeYAbC7a8+8aG2TwS9AsHXR0zhxZ/RkzjorsInn8ZvXZQA="
                        appLicense.Save()
                    Case (7)
                        appLicense.LicenseCode = "FgIAANmlXGO8Zc4BHgAC4IsR6uK71Sp3GGt3V8+fNZTiv5S+XILHwSSV2kD/U1f/O7o1iwcpAZWQ1pe/Xnw="
                        appLicense.Save()
                    Case (8)
                        appLicense.LicenseCode = "FgIAADvzfgi2nM4BHgA4IMSi8FvHD5l1xkoHbOfKPR6mEZtYsH+9NugefgFjEIGL9gR1V2lYNbiOkDsrMLI="
                        appLicense.Save()
                    Case (9)
                        appLicense.LicenseCode = "FgIAADNtLxDRIM8BHgAGKPAsnNrS0Q2jg6Q6ZKYGS6CJ9lblnkRRcvjqYPE4diHQnIVMMjfDxXlXkaxI0M8="
                        appLicense.Save()
                    Case (10)
                        appLicense.LicenseCode = "FgIAAMkaSYhM/NEBHgBjJz0hrsvyNbyRmO1h8jRnM1gPHHWvaq6eClY7najIYWh5i7D46J0m2iIyhZ2hTTU="
                        appLicense.Save()
                    Case (11)
                        appLicense.LicenseCode = "FgIAAFg4ibGvg9IBHgAXQfWqP385F1UuCGkCA9UpjMy5ct//4lpeWExxolHunGhhZ62NoouCIJ/tQ0DdhS8="
                        appLicense.Save()
                    Case (12)
                        appLicense.LicenseCode = "FgIAANFRb66TqdMBHgBEF3/QlqZ/nJXA7xgrNfxxL1X0kNrIUNMq4P7HnwDWZH9ncwyDtOI4mqWrmT5DnVU="
                        appLicense.Save()
                    Case (13)
                        appLicense.LicenseCode = "FgIAAPVYEWeoE9QBHgBFEu3riI7V7ayuQqSxFVrEh3o5ESwrbtJch+tzoYCURCMyBEDmEn6Cwn80juNopUg="
                        appLicense.Save()
                    Case (14)
                        appLicense.LicenseCode = "FgIAAChxIy5Np9QBHgAKoG29uS9Rx92LDrsuCnR4NdPPccYYCBhvJO0iumx/nVjvvmhdDtLyj4KAvLoPS9k="
                        appLicense.Save()
                    Case Else
                        Return False
                End Select
            End If

            If appLicense.Status = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    'Applikationslizenz aktivieren
    Public Function Activate(ByVal sValue As String) As Boolean
        ' Empty input is rejected before the license is touched.
        If sValue = "" Then Return False
        Try
            ' The code replaces the one held in memory; nothing is written to the registry at this
            ' point.
            appLicense.LicenseCode = sValue
            ' Codes limited by activation count go through Register with this code; Register's own
            ' return value is discarded and bChecked is returned instead.
            If appLicense.HasMaxActivations Then
                Register(sValue)
                Return bChecked
            Else
                ' Without an activation limit, a code with status 0 is saved at once; otherwise
                ' nothing is saved, though the held code has already been replaced.
                If appLicense.Status = 0 Then
                    appLicense.Save()
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Lizenznehmer ermitteln
    Public Function Info() As String
        ' Licensee name from the user data; "" when there is none, on error, or for the bare
        ' "organisation=" value.
        Try
            If appLicense.HasUserData Then
                If appLicense.UserData = "organisation=" Then
                    Return ""
                Else
                    Return appLicense.UserData
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    'Applikation registrieren
    Public Function Register(Optional ByVal sValue As String = "") As Boolean
        ' Only indices 0 to 2 get a service address here; indices 3 to 14 leave LicenseServiceURL
        ' as it was and continue below.
        Try
            Select Case iProd
                Case (0)
                    ' isInternal picks between the internal and the public service address for
                    ' this product.
                    If isInternal Then
                        appLicense.LicenseServiceURL = "http://172.20.20.3/mailconnect/service.asmx"
                    Else
                        appLicense.LicenseServiceURL = "https://licensing.vendor.example/mailconnect/service.asmx"
                    End If
                Case (1)
                    If isInternal Then
                        appLicense.LicenseServiceURL = "http://172.20.20.3/archivexplorer/service.asmx"
                    Else
                        appLicense.LicenseServiceURL = "https://licensing.vendor.example/archivexplorer/service.asmx"
                    End If
                Case (2)
                    If isInternal Then
                        appLicense.LicenseServiceURL = "http://172.20.20.3/hotconnect/service.asmx"
                    Else
                        appLicense.LicenseServiceURL = "https://licensing.vendor.example/hotconnect/service.asmx"
                    End If
                Case (3)

                Case (4)

                Case (5)

                Case (6)

                Case (7)

                Case (8)

                Case (9)

                Case (10)

                Case (11)

                Case (12)

                Case (13)

                Case (14)

                Case Else
                    Return False
            End Select

            ' The internal path resets the library status, applies sValue and reports validity
            ' directly, without saving and without the dialog; an empty sValue is applied as it
            ' is.
            If isInternal = True Then
                appLicense.ResetStatus()

                appLicense.LicenseCode = sValue
                If (appLicense.Status = 0) Then
                    Return True
                Else
                    ' Status text kept for the caller to read after a rejected code.
                    licStatus = appLicense.Status.ToString
                    Return False
                End If
            End If

            ' The modal dialog receives the shared license object and the product prefix; a
            ' non-empty sValue is pre-filled into its license text field.
            Dim fRegister As New fRegister(appLicense, sProduct)
            If sValue <> "" Then fRegister._sLicString.Text = sValue
            fRegister.ShowDialog()
            fRegister.Dispose()
            ' The result is bChecked as left after the dialog closes, not anything read from the
            ' license in this method.
            Return bChecked

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
