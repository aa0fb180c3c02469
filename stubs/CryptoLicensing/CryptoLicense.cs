// Stand-in for LogicNP.CryptoLicensing.CryptoLicense and its licence server (neither can be had here).
// It always refuses: no licence code is ever Licensed, and online/offline activation and deactivation fail.
// Codes are stored, loaded and removed for real, per product, as files in the user's application data folder
// instead of the registry. Only the members that SecuLib (cLic, mMain, fRegister) calls are here.
using System;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;

namespace LogicNP.CryptoLicensing
{
    /// <summary>
    /// A licence code for one product (chosen by <see cref="ValidationKey"/>): storage, status and machine code.
    /// </summary>
    public class CryptoLicense
    {
        #region Fields

        private static readonly Regex _serialPattern = new Regex("^[A-Za-z0-9]{4,}(-[A-Za-z0-9]{4,})+$");

        private string _licenseCode;
        private LicenseStatus? _status;
        private Exception _statusException;

        #endregion

        #region Properties

        /// <summary>Where codes are stored. The stand-in keeps every mode as files (see <see cref="Save"/>).</summary>
        public LicenseStorageMode StorageMode { get; set; }

        /// <summary>The product's public validation key; it also names the product's store.</summary>
        public string ValidationKey { get; set; }

        /// <summary>URL of the licence service used for online activation.</summary>
        public string LicenseServiceURL { get; set; }

        /// <summary>The licence code being checked. Setting it clears the cached status.</summary>
        public string LicenseCode
        {
            get { return _licenseCode; }
            set
            {
                _licenseCode = value;
                ResetStatus();
            }
        }

        /// <summary>Status of <see cref="LicenseCode"/>, evaluated once until <see cref="ResetStatus"/>. Never Licensed.</summary>
        public LicenseStatus Status
        {
            get
            {
                if (_status == null)
                {
                    _status = Evaluate(out _statusException);
                }
                return _status.Value;
            }
        }

        // Details of an accepted licence. The stand-in accepts none, so none carries a limit, date, user or feature.

        /// <summary>Whether the licence is an evaluation (trial) licence (no accepted one exists).</summary>
        public bool IsEvaluationLicense() => false;
        /// <summary>Whether the licence is limited by activations (none is).</summary>
        public bool HasMaxActivations => false;
        /// <summary>Whether the licence has a usage-day limit (none has).</summary>
        public bool HasMaxUsageDays => false;
        /// <summary>Usage-day limit (0: none).</summary>
        public int MaxUsageDays => 0;
        /// <summary>Days used so far (0: none).</summary>
        public int CurrentUsageDays => 0;
        /// <summary>Whether the licence has an expiry date (none has).</summary>
        public bool HasDateExpires => false;
        /// <summary>Expiry date (none).</summary>
        public DateTime DateExpires => DateTime.MinValue;
        /// <summary>Whether the licence carries user data (none does).</summary>
        public bool HasUserData => false;
        /// <summary>User data of the licence (empty).</summary>
        public string UserData => string.Empty;
        /// <summary>Whether the licence carries features (none does).</summary>
        public bool HasFeatures => false;
        /// <summary>Feature bits of the licence (0).</summary>
        public int Features => 0;

        private string StoreFile
        {
            get
            {
                using (SHA256 sha = SHA256.Create())
                {
                    byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(ValidationKey ?? string.Empty));
                    string product = BitConverter.ToString(hash, 0, 8).Replace("-", string.Empty);
                    string folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    return Path.Combine(folder, "CryptoLicensingStandIn", product + ".lic");
                }
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Whether the text is a serial (groups of at least four letters or digits joined by '-') rather than a code.
        /// </summary>
        public static bool IsSerial(string text)
        {
            return text != null && _serialPattern.IsMatch(text.Trim());
        }

        /// <summary>Lets a subclass set up the request to the licence server (e.g. a proxy).</summary>
        public virtual void InitWebRequest(HttpWebRequest request)
        {
        }

        /// <summary>Loads the product's stored code into <see cref="LicenseCode"/>; false when none is stored.</summary>
        public bool Load()
        {
            string file = StoreFile;
            if (!File.Exists(file))
            {
                return false;
            }
            string code = File.ReadAllText(file).Trim();
            if (code.Length == 0)
            {
                return false;
            }
            LicenseCode = code;
            return true;
        }

        /// <summary>Stores <see cref="LicenseCode"/> for the product.</summary>
        public void Save()
        {
            string file = StoreFile;
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, LicenseCode ?? string.Empty);
        }

        /// <summary>Deletes the product's stored code and clears <see cref="LicenseCode"/>.</summary>
        public void Remove()
        {
            File.Delete(StoreFile);
            LicenseCode = string.Empty;
        }

        /// <summary>Clears the cached status so that the next read evaluates the code again.</summary>
        public void ResetStatus()
        {
            _status = null;
            _statusException = null;
        }

        /// <summary>The reason for the given status of the current code, or null when the code does not have it.</summary>
        public Exception GetStatusException(LicenseStatus status)
        {
            return Status == status ? _statusException : null;
        }

        /// <summary>Deactivates the licence at the server; returns the deactivation code, empty when it failed (always).</summary>
        public string Deactivate()
        {
            return string.Empty;
        }

        /// <summary>
        /// Identifies this machine: Base64 of the first 16 bytes of SHA-256 over the machine id and machine name.
        /// </summary>
        public string GetLocalMachineCodeAsString()
        {
            string machineId = File.Exists("/etc/machine-id") ? File.ReadAllText("/etc/machine-id").Trim() : string.Empty;
            using (SHA256 sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(machineId + "|" + Environment.MachineName));
                return Convert.ToBase64String(hash, 0, 16);
            }
        }

        /// <summary>Re-encodes Base64 text as Base32 (RFC 4648 alphabet, no padding).</summary>
        public string Base64StringToBase32String(string base64)
        {
            const string alphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567";
            StringBuilder result = new StringBuilder();
            int buffer = 0;
            int bits = 0;
            foreach (byte b in Convert.FromBase64String(base64))
            {
                buffer = (buffer << 8) | b;
                bits += 8;
                while (bits >= 5)
                {
                    bits -= 5;
                    result.Append(alphabet[(buffer >> bits) & 31]);
                }
            }
            if (bits > 0)
            {
                result.Append(alphabet[(buffer << (5 - bits)) & 31]);
            }
            return result.ToString();
        }

        private LicenseStatus Evaluate(out Exception reason)
        {
            string code = (LicenseCode ?? string.Empty).Trim();
            if (code.Length == 0)
            {
                reason = new InvalidOperationException("No licence code is set.");
                return LicenseStatus.InvalidCode;
            }
            if (IsSerial(code))
            {
                reason = RefusalOfLicenseServer("activation of serial " + code);
                return LicenseStatus.ActivationFailed;
            }
            try
            {
                Convert.FromBase64String(code);
            }
            catch (FormatException ex)
            {
                reason = new FormatException("The licence code is not Base64 text: " + ex.Message, ex);
                return LicenseStatus.InvalidCode;
            }
            reason = new CryptographicException("The licence code's signature cannot be verified against this product's "
                + "validation key: this stand-in holds no verifiable licence and accepts no code.");
            return LicenseStatus.InvalidSignature;
        }

        private Exception RefusalOfLicenseServer(string request)
        {
            if (string.IsNullOrEmpty(LicenseServiceURL))
            {
                return new WebException("The " + request + " was not sent: no licence service URL is set.");
            }
            try
            {
                HttpWebRequest webRequest = (HttpWebRequest)WebRequest.Create(LicenseServiceURL);
                InitWebRequest(webRequest);
                WebProxy proxy = webRequest.Proxy as WebProxy;
                string via = proxy?.Address != null ? " via proxy " + proxy.Address : string.Empty;
                return new WebException("The licence server stand-in at " + LicenseServiceURL + via + " refused the "
                    + request + ": it activates nothing.");
            }
            catch (Exception ex)
            {
                return new WebException("The " + request + " was not sent: " + ex.Message, ex);
            }
        }

        #endregion
    }
}
