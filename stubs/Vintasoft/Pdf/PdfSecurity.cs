// Stand-in for the Vintasoft Imaging SDK (not served): Vintasoft.Imaging.Pdf.Security, the encryption settings that
// PdfDocument.Pack hands on to PDFsharp's standard security handler.
using System;

namespace Vintasoft.Imaging.Pdf.Security
{
    /// <summary>
    /// Encryption algorithms of a PDF document.
    /// </summary>
    public enum EncryptionAlgorithm
    {
        /// <summary>AES (128 bit: PDF 1.6 security handler V4; 256 bit: V5).</summary>
        AES
    }

    /// <summary>
    /// What a user who opens the document with the user password may do. The values are the bits of the PDF
    /// permission flags /P (ISO 32000-1, table 22).
    /// </summary>
    [Flags]
    public enum UserAccessPermissions
    {
        /// <summary>Fill in existing form fields (bit 9).</summary>
        FillInExistingFields = 1 << 8,

        /// <summary>Insert, rotate or delete pages, create bookmarks and thumbnails (bit 11).</summary>
        AssembleDocument = 1 << 10,

        /// <summary>Everything: print, modify, extract, annotate, fill in, accessibility, assemble, print in high quality.</summary>
        All = (1 << 2) | (1 << 3) | (1 << 4) | (1 << 5) | (1 << 8) | (1 << 9) | (1 << 10) | (1 << 11)
    }

    /// <summary>
    /// Encryption of a PDF document: algorithm, key length, passwords and user permissions.
    /// </summary>
    public class EncryptionSystem
    {
        /// <summary>
        /// Creates the encryption settings.
        /// </summary>
        public EncryptionSystem(EncryptionAlgorithm algorithm, int keyLength, string userPassword, string ownerPassword, UserAccessPermissions permissions)
        {
            Algorithm = algorithm;
            KeyLength = keyLength;
            UserPassword = userPassword;
            OwnerPassword = ownerPassword;
            Permissions = permissions;
        }

        internal EncryptionAlgorithm Algorithm { get; }

        internal int KeyLength { get; }

        internal string UserPassword { get; }

        internal string OwnerPassword { get; }

        internal UserAccessPermissions Permissions { get; }

        /// <summary>
        /// Puts these settings on a PDFsharp document, to take effect when it is saved.
        /// </summary>
        internal void ApplyTo(PdfSharp.Pdf.PdfDocument document)
        {
            var settings = document.SecuritySettings;
            settings.UserPassword = UserPassword;
            settings.OwnerPassword = OwnerPassword;
            settings.PermitPrint = Permits(1 << 2);
            settings.PermitModifyDocument = Permits(1 << 3);
            settings.PermitExtractContent = Permits(1 << 4);
            settings.PermitAnnotations = Permits(1 << 5);
            settings.PermitFormsFill = Permits(1 << 8);
            settings.PermitAssembleDocument = Permits(1 << 10);
            settings.PermitFullQualityPrint = Permits(1 << 11);
            if (KeyLength > 128)
                document.SecurityHandler.SetEncryptionToV5();
            else
                document.SecurityHandler.SetEncryptionToV4UsingAES();
        }

        private bool Permits(int bit)
        {
            return ((int)Permissions & bit) != 0;
        }
    }
}
