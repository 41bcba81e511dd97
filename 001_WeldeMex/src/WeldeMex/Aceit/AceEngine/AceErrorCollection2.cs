/*
 * Wraps a native TErrorList pointer and forwards sorting, unhiding and hidden-status queries to
 * UnsafeNativeMethods, while also keeping a managed list of hidden AceError objects. ShowError
 * keeps the two in step by unhiding natively and then dropping the matching managed entry;
 * IsErrorHidden consults only the native list.
 */
using System;
using System.Collections.Generic;


namespace WeldeMex.Aceit.AceEngine
{
    public partial class AceErrorCollection2 : AceErrorCollection, IDisposable
    {
        /// <summary>
        /// Sort casts these values directly to TError.TSortOrder, so their numbers must match that
        /// type's values.
        /// </summary>
        public enum SortOrder
        {
            BySeverity = 1,
            ByRow = 2,
            ByErrorCode = 3,
            ByMessage = 4
        }

        private bool m_IsPersonal;
        unsafe private TErrorList* m_Errors;
        private List<AceError> m_HiddenErrors;
        public bool IsLinked
        {
            get
            {
                return !m_IsPersonal;
            }
        }
        public List<AceError> HiddenErrors
        {
            get { return m_HiddenErrors; }
            set { m_HiddenErrors = value; }
        }

        public unsafe void Sort(SortOrder FirstOrdering, bool IsFirstAscending, SortOrder SecondOrdering, bool IsSecondAscending)
        {

            UnsafeNativeMethods.TErrorSortOrder(m_Errors, (TError.TSortOrder)FirstOrdering, IsFirstAscending, (TError.TSortOrder)SecondOrdering, IsSecondAscending);
            // Keeps this wrapper reachable until the native call returns, so it cannot be
            // collected while m_Errors is still in use.
            GC.KeepAlive(this);
        }
        public unsafe void Sort(SortOrder Ordering, bool IsAscending)
        {

            UnsafeNativeMethods.TErrorSortOrder(m_Errors, (TError.TSortOrder)Ordering, IsAscending);
            GC.KeepAlive(this);
        }
        public unsafe void ShowError(int Code)
        {
            UnsafeNativeMethods.TErrorListShowError(m_Errors, Code);

            AceError found_error=null;
            // Finds the first hidden entry whose ErrorCode equals Code; HiddenErrors must be
            // non-null here, or the foreach throws NullReferenceException.
            foreach(AceError each_error in m_HiddenErrors)
            {
                if (each_error.ErrorCode==Code)
                {
                    found_error=each_error;
                    break;
                }
            }

            // The removal runs after the loop because changing a List<T> during foreach throws;
            // only the first matching entry is removed.
            if (found_error!=null)
                m_HiddenErrors.Remove(found_error);

            GC.KeepAlive(this);
        }
        public unsafe bool IsErrorHidden(int Code)
        {
            bool result = UnsafeNativeMethods.TErrorListIsErrorHidden(m_Errors, Code);
            GC.KeepAlive(this);
            return result;
        }
        #region IDisposable Members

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
