/*
 * Wraps a pointer to a native TError record and exposes its error code as the first int of that
 * record, with numeric code and severity enums. Dispose follows the standard pattern: it runs
 * ReleaseResources and then suppresses finalization.
 */
using System;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class AceError : NotifyingObject, IDisposable
    {
        /// <summary>
        /// Each member has an explicit number rather than its position, so the list is not in
        /// numeric order (UserCancelled is 14 but follows PasswordNotValid at 38).
        /// </summary>
        public enum Code
        {
            NoError = 0,
            InternalFailure = 8,
            CannotAccessConverter = 12,
            CannotConvertSession = 13,
            InvalidLicense = 21,
            CannotOpenSession = 23,
            FileUnsupportedByLicense = 24,
            PasswordNotValid = 38,
            UserCancelled = 14,
            InvalidFilePath = 39,
            CannotSaveSession = 40,
            CannotSaveEncryptedSession = 41,
            CannotSaveNewFunctionality = 42,
        }

        public enum SeverityLevel
        {
            Fatal = 1,
            Warning = 2,
            Information = 3,
            Ignore = 99,
            Unknown = 98,
            UnusedVariable = 99
        }

        private bool m_IsPersonal;
        unsafe private TError* m_Error;
        public static int NotRowError = -1;

        /// <summary>
        /// Reads and writes the first four bytes of the record that m_Error points to; there is no
        /// null check, so m_Error must point to valid memory.
        /// </summary>
        public unsafe int ErrorCode
        {
            set
            {
                *(int*)m_Error = value;
            }
            get
            {
                return *(int*)m_Error;
            }
        }

        public bool IsLinked
        {
            get
            {
                return !m_IsPersonal;
            }
        }
        #region IDisposable Members

        /// <summary>
        /// A_0 is true when Dispose() is called directly; when it is false, this method releases
        /// nothing.
        /// </summary>
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                ReleaseResources();
            }
        }
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion



    }
}
