/*
 * Lets the user borrow a license for a chosen number of days, or return it, using the license
 * type, server and port given to the constructor. Borrow first checks the day count with
 * ValidateDays. Both buttons then disable the form's controls and call the license manager
 * synchronously. Any non-empty string the manager returns is shown as an error report; otherwise a
 * success message appears.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace LicenseClientTool
{
    public partial class LicenseBorrow : Form
    {
        #region Members
        /// <summary>
        /// Upper bound for the day count. ValidateDays accepts 1 through this value and quotes it
        /// in every rejection message.
        /// </summary>
        private const int MAX_BORROW_DAYS = 14;
        private string m_licenseType = "";
        private string m_serverName = "";
        private string m_portNumber = "";

        private List<LicenseInfo> licenses = new List<LicenseInfo>();
        #endregion

        /// <summary>
        /// Stores the license type, server and port that each borrow and return call passes to the
        /// license manager.
        /// </summary>
        public LicenseBorrow(string licenseType,
                             string serverName,
                             string portNumber)
        {
            InitializeComponent();
            m_licenseType = licenseType;
            m_serverName = serverName;
            m_portNumber = portNumber;
        }

        #region Form Events
        private void LicenseBorrow_OnFormLoad(object sender, EventArgs e)
        {
            LoadData();
        }

        private void LicenseBorrow_FormClosing(object sender, FormClosingEventArgs e)
        {
        }
        #endregion

        #region Form Load
        private void LoadData()
        {
        }

        /// <summary>
        /// Returns true only when the text box holds an integer from 1 to MAX_BORROW_DAYS, and
        /// shows one message box otherwise. For example, "7" returns true, "0" or "15" fail the
        /// range check, and "abc" or a number beyond the Int32 range fail while parsing.
        /// </summary>
        private bool ValidateDays()
        {
            bool bReturn = false;
            // Starts outside the valid range, so a failed parse can never pass the range check.
            int days = -1;
            bool bInvalid = false;

            try
            {
                days = Convert.ToInt32(textBoxDaysToBorrow.Text);
            }
            catch (FormatException)
            {
                bInvalid = true;
                MessageBox.Show("Days to borrow must be between 1 and " + MAX_BORROW_DAYS + " inclusive",
                                "Borrow");
            }
            catch (OverflowException)
            {
                bInvalid = true;
                MessageBox.Show("Days to borrow must be between 1 and " + MAX_BORROW_DAYS + " inclusive",
                                "Borrow");
            }
            finally
            {
                // This block also runs after either catch, so bInvalid keeps a parse failure from
                // showing a second message.
                if ((days < Int32.MaxValue) && (!bInvalid))
                {
                    if (days < 1 || days > MAX_BORROW_DAYS)
                    {
                        MessageBox.Show("Days to borrow must be between 1 and " + MAX_BORROW_DAYS + " inclusive",
                                        "Borrow");
                    }
                    else
                    {
                        bReturn = true;
                    }
                }
            }

            return bReturn;
        }
        #endregion

        #region Button Events
        private void buttonBorrow_Click(object sender, EventArgs e)
        {
            if (!ValidateDays())
            {
                return;
            }

            // The wait cursor and disabled controls cover the call below, which blocks the UI
            // thread until the license manager answers.
            Cursor.Current = Cursors.WaitCursor;
            EnableControls(false);

            // Parsing again cannot throw here, because ValidateDays has just accepted the same
            // text.
            int days = Convert.ToInt32(textBoxDaysToBorrow.Text);
            string data = LicenseManager.CPLicenseManager.BorrowLicense(m_licenseType,
                                                                        m_serverName,
                                                                        m_portNumber,
                                                                        days);
            // A null or empty result means success; any other text is the manager's error report.
            if(!string.IsNullOrEmpty(data))
            {
                // Line feeds become the platform newline so each line of the report shows
                // separately in the message box.
                string fixedData = data.Replace("\n", Environment.NewLine);
                LicenseClientTool.ShowMessageBox("Error borrowing license: " + Environment.NewLine + Environment.NewLine + fixedData,
                                                 "Borrow");
            }
            else
            {
                MessageBox.Show("Borrow successful.",
                                "Borrow");
            }

            Cursor.Current = Cursors.Default;
            EnableControls(true);
            LoadData();
        }

        /// <summary>
        /// Return needs no day count, so it goes straight to the license manager with the stored
        /// type, server and port.
        /// </summary>
        private void buttonReturn_Click(object sender, EventArgs e)
        {
            EnableControls(false);
            Cursor.Current = Cursors.WaitCursor;
            string data = LicenseManager.CPLicenseManager.ReturnLicense(m_licenseType,
                                                                        m_serverName,
                                                                        m_portNumber);
            if (!string.IsNullOrEmpty(data))
            {
                string fixedData = data.Replace("\n", Environment.NewLine);
                LicenseClientTool.ShowMessageBox("Error returning license: " + Environment.NewLine + Environment.NewLine + fixedData,
                                                 "Borrow");
            }
            else
            {
                MessageBox.Show("Return successful.",
                                "Borrow");
            }

            Cursor.Current = Cursors.Default;
            EnableControls(true);
        }

        /// <summary>
        /// Switches all four inputs together, including Close, so no second request or dismissal
        /// can start while a call is running.
        /// </summary>
        private void EnableControls(bool enable)
        {
            textBoxDaysToBorrow.Enabled = enable;
            buttonBorrow.Enabled = enable;
            buttonReturn.Enabled = enable;
            btnClose.Enabled = enable;
        }
        #endregion
    }
}
