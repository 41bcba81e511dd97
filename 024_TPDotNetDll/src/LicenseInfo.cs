/*
 * Asks a license manager, built from an application name and a country code, for the license state
 * once at construction, and keeps the results read-only. A non-empty error message means not
 * licensed. The detail text shows the licensee, when there is one, and the expiration date. Any
 * exception from the manager is caught: its message becomes the error, licensing is false, the
 * detail text is emptied and the warning stays null.
 */
namespace TPDotNetDll
{
    public class LicenseInfo
    {
        private bool m_isLicensed;

        private string m_errorMessage;
        private string m_detailInformation;
        private string m_warningMessage;

        public bool IsLicensed => m_isLicensed;
        public string ErrorMessage => m_errorMessage;
        public string DetailInformation => m_detailInformation;
        public string WarningMessage => m_warningMessage;

        public LicenseInfo(string applicationName, uint countryCode)
        {
            SetDefaultValues(applicationName, countryCode);
        }

        private void SetDefaultValues(string applicationName, uint countryCode)
        {
            try
            {
                var licenseManager = new LicenseManager.CPLicenseManager(applicationName, countryCode);
                m_errorMessage = licenseManager.GetErrorMessage();

                if (!string.IsNullOrEmpty(m_errorMessage))
                {
                    m_isLicensed = false;
                }
                else
                    m_isLicensed = true;

                // A null or empty licensee leaves only the expiration line; otherwise the licensee
                // line comes first, followed by a new line.
                if (string.IsNullOrEmpty(licenseManager.GetLicensee()))
                {
                    m_detailInformation = "Expiration Date: " + licenseManager.GetExpirationDate();
                }
                else
                {
                    m_detailInformation = "Licensed To: " + licenseManager.GetLicensee() + System.Environment.NewLine +
                                        "Expiration Date: " + licenseManager.GetExpirationDate();
                }

                m_warningMessage = "Warning: This computer program is protected by copyright law and international treaties. Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent possible under the law.";
            }
            catch (System.Exception e)
            {
                m_errorMessage = e.Message;
                m_isLicensed = false;
                m_detailInformation = System.String.Empty;
            }
        }
    }
}
