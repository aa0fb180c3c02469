// Stand-in for LogicNP.CryptoLicensing.LicenseStorageMode (the commercial licence library is not served).
namespace LogicNP.CryptoLicensing
{
    /// <summary>
    /// Where licence codes are kept.
    /// </summary>
    public enum LicenseStorageMode
    {
        /// <summary>Per-product store; the stand-in keeps it as files in the user's application data folder.</summary>
        ToRegistry
    }
}
