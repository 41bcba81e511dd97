// Stand-in for the outside licence manager library (LicenseManager.CPLicenseManager), which can't be had.
// It answers as a licence server that can't be reached: no licence, no licensee, no features, and
// every borrow or return fails. Nothing in it can turn the answer to yes.
using System.Collections.Generic;

namespace LicenseManager
{
    /// <summary>One feature of a licence, as GetLicenseFeatures lists it.</summary>
    public class CPFeatureInfo
    {
        public string Feature { get; set; }
        public string End { get; set; }
        public string Comment { get; set; }
        public string Options { get; set; }
    }

    public class CPLicenseManager
    {
        public const string FRAMEWORK_ENTITY_TYPE_TRUEMAPPER_M = "TrueMapper";
        public const string FRAMEWORK_ENTITY_TYPE_TRUEEXPLORER_M = "TrueExplorer";
        public const string FRAMEWORK_ENTITY_TYPE_COM_M = "COM";
        public const string FRAMEWORK_ENTITY_TYPE_BOEEXPRESS_M = "BOEExpress";

        private readonly string m_errorMessage;

        /// <summary>Checks out a licence for the application; the check always fails.</summary>
        public CPLicenseManager(string applicationName, uint countryCode)
        {
            m_errorMessage = Unreachable(null, null) + "No license for " + applicationName + " is available.";
        }

        public string GetErrorMessage() => m_errorMessage;

        public string GetLicensee() => string.Empty;

        public string GetExpirationDate() => string.Empty;

        /// <summary>Features of the licence on the server: none, as no server answers.</summary>
        public static List<CPFeatureInfo> GetLicenseFeatures(string licenseType, string serverName, string portNumber, string licenseContent)
        {
            return new List<CPFeatureInfo>();
        }

        /// <summary>Returns null on success, else the error text.</summary>
        public static string BorrowLicense(string licenseType, string serverName, string portNumber, int days)
        {
            return Unreachable(serverName, portNumber) + "The " + licenseType + " license can't be borrowed.";
        }

        /// <summary>Returns null on success, else the error text.</summary>
        public static string ReturnLicense(string licenseType, string serverName, string portNumber)
        {
            return Unreachable(serverName, portNumber) + "The " + licenseType + " license can't be returned.";
        }

        private static string Unreachable(string serverName, string portNumber)
        {
            string server = string.IsNullOrEmpty(serverName) ? "the license server" : "license server " + serverName + (string.IsNullOrEmpty(portNumber) ? "" : ":" + portNumber);
            return "Cannot connect to " + server + ".\n";
        }
    }
}
