// Stand-in for LogicNP.CryptoLicensing.LicenseStatus (the commercial licence library is not served).
namespace LogicNP.CryptoLicensing
{
    /// <summary>
    /// Result of checking a licence code. Only <see cref="Licensed"/> (0) means valid; the stand-in never reports it.
    /// </summary>
    public enum LicenseStatus
    {
        /// <summary>The code is valid. Never reported by the stand-in.</summary>
        Licensed = 0,
        /// <summary>The code is valid but not activated on this machine.</summary>
        NotActivated = 1,
        /// <summary>No code is set, or the code is not Base64 text.</summary>
        InvalidCode = 2,
        /// <summary>The code's signature could not be verified against the product's validation key.</summary>
        InvalidSignature = 3,
        /// <summary>The licence server refused to activate a serial.</summary>
        ActivationFailed = 4
    }
}
