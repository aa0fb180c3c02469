Namespace Global.Telmevio.Licensing

    ''' <summary>
    ''' The licence of one product as the programs check it: a thin layer over <see cref="Global.SecuLib.cLic"/>
    ''' with English texts. Nothing here passes the check that cLic makes.
    ''' </summary>
    Public Class License

        Private _lic As New Global.SecuLib.cLic()

        ''' <summary>
        ''' Initialises the licence of the product with the given code (for example 1304).
        ''' </summary>
        Public Sub New(ByVal productCode As Integer)
            _lic.Init(productCode, 1)
        End Sub

        ''' <summary>
        ''' Shows the registration dialog and returns when it is closed.
        ''' </summary>
        Public Sub ShowRegistrationWindow()
            _lic.Register()
        End Sub

        ''' <summary>
        ''' Whether the product is licensed (cLic.Check). The argument is not used.
        ''' </summary>
        Public Function IsLicensed(ByVal context As Object) As Boolean
            Return _lic.Check()
        End Function

        ''' <summary>
        ''' The licensee from the licence's user data, or "" when it has none.
        ''' </summary>
        Public ReadOnly Property LicensedTo As String
            Get
                Return _lic.Info()
            End Get
        End Property

        ''' <summary>
        ''' The licence status as a sentence, for example "Your trial license has expired".
        ''' </summary>
        Public ReadOnly Property Status As String
            Get
                Return _lic.Status()
            End Get
        End Property

    End Class

End Namespace
