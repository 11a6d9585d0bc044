using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;

namespace CommonHelper.License
{
    /// <summary>Kind of product a licence grants. Free, FREE and FREEWARE are Freeware.</summary>
    public enum ProductType
    {
        Freeware = 0,
        Free = Freeware,
        FREE = Freeware,
        FREEWARE = Freeware,
        EvalPlain = 1
    }

    /// <summary>The terms of a licence, as signed by the maker.</summary>
    public class LicenseClass
    {
        public ProductType ProdLicType { get; set; }
        public bool EvalLicense { get; set; }
        public bool IsTimeBombed { get; set; }
        /// <summary>Days a time-bombed licence runs from its install date.</summary>
        public int ExpireDays { get; set; }
        /// <summary>Releases after this date are not covered by the licence.</summary>
        public DateTime MaintenanceEnd { get; set; }
    }

    /// <summary>The dates a time-bombed licence keeps beside its signed terms.</summary>
    public class TimeBomb
    {
        public DateTime InstallDate { get; set; }
        public DateTime LastLogonDate { get; set; }

        public void SetLastLogonDate(long ticks)
        {
            LastLogonDate = new DateTime(ticks);
        }
    }

    /// <summary>Thrown when a licence text is missing, malformed or not signed by the maker.</summary>
    public class LicenseException : Exception
    {
        public LicenseException(string message) : base(message) { }
    }

    /// <summary>
    /// Reads licence texts: &lt;License&gt;&lt;Data&gt;terms&lt;/Data&gt;&lt;Signature&gt;Base64&lt;/Signature&gt;&lt;TimeBomb .../&gt;&lt;/License&gt;.
    /// The terms count only when the signature verifies (RSA, SHA-256) against the maker's public
    /// key. This project does not hold that key, so no licence text verifies here.
    /// </summary>
    public static class LicenseHandler
    {
        /// <summary>The maker's public RSA key (key XML); not part of this project.</summary>
        private const string MakerPublicKey = "";

        /// <summary>The signed terms of the text; throws LicenseException when they do not verify.</summary>
        public static LicenseClass GetLicenseFromText(string licenseText)
        {
            if (string.IsNullOrEmpty(licenseText))
                throw new LicenseException("No licence is installed.");

            XElement root;
            try
            {
                root = XElement.Parse(licenseText);
            }
            catch (Exception ex)
            {
                throw new LicenseException("The licence cannot be read: " + ex.Message);
            }

            string data = (string)root.Element("Data");
            string signature = (string)root.Element("Signature");
            if (string.IsNullOrEmpty(data) || string.IsNullOrEmpty(signature) || !VerifySignature(Encoding.UTF8.GetBytes(data), signature))
                throw new LicenseException("The licence is not signed by the maker.");

            XElement terms = XElement.Parse(data);
            return new LicenseClass
            {
                ProdLicType = (ProductType)Enum.Parse(typeof(ProductType), (string)terms.Element("ProductType")),
                EvalLicense = (bool)terms.Element("EvalLicense"),
                IsTimeBombed = (bool)terms.Element("IsTimeBombed"),
                ExpireDays = (int)terms.Element("ExpireDays"),
                MaintenanceEnd = DateTime.ParseExact((string)terms.Element("MaintenanceEnd"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            };
        }

        /// <summary>The time bomb of the text, or null when it has none.</summary>
        public static TimeBomb GetTimeBombInfoFromLicense(string licenseText)
        {
            if (string.IsNullOrEmpty(licenseText))
                return null;

            XElement timeBomb = XElement.Parse(licenseText).Element("TimeBomb");
            if (timeBomb == null)
                return null;

            return new TimeBomb
            {
                InstallDate = new DateTime((long)timeBomb.Attribute("InstallDate")),
                LastLogonDate = new DateTime((long)timeBomb.Attribute("LastLogonDate"))
            };
        }

        /// <summary>The text with its time bomb replaced; the signed terms stay as they are.</summary>
        public static string SetTimeBombInfoToLicense(string licenseText, TimeBomb timeBomb)
        {
            XElement root = XElement.Parse(licenseText);
            root.SetElementValue("TimeBomb", null);
            root.Add(new XElement("TimeBomb",
                new XAttribute("InstallDate", timeBomb.InstallDate.Ticks),
                new XAttribute("LastLogonDate", timeBomb.LastLogonDate.Ticks)));
            return root.ToString();
        }

        private static bool VerifySignature(byte[] data, string signature)
        {
            if (string.IsNullOrEmpty(MakerPublicKey))
                return false;

            try
            {
                using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
                {
                    rsa.FromXmlString(MakerPublicKey);
                    return rsa.VerifyData(data, CryptoConfig.MapNameToOID("SHA256"), Convert.FromBase64String(signature));
                }
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
