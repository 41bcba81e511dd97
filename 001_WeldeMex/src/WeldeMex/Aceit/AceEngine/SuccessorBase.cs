using System;
using System.Security.Cryptography;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// A Successor Base
    /// </summary>
    public class SuccessorBase : IDisposable
    {
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// A Referencing Equation
        /// </summary>
        private string m_ReferencingEquation;

        /// <summary>
        /// The id of the variable this row is being successed to...by the m_ReferencingEquation...(consider...m_ReferencingEquation [uses] = m_IDReferenced).
        /// </summary>
        private string m_IDReferenced;

        #endregion

        /*===============================================================================*/
        #region  Construction/Destruction

        /// <summary>
        /// This constructor does a straight copy of the data.
        /// </summary>
        /// <param name="Source"></param>
        public SuccessorBase(SuccessorBase Source)
        {
            // Both strings are shared with Source, which is harmless because strings are
            // immutable. Source must not be null.
            m_ReferencingEquation = Source.m_ReferencingEquation;
            m_IDReferenced = Source.m_IDReferenced;
        }


        /// <summary>
        /// This constructor is simple, just sets the data
        /// </summary>
        /// <param name="ID">id of the variable</param>
        /// <param name="Equation"></param>
        public SuccessorBase(string ID, string Equation)
        {
            // The first argument is the id and the second the equation, so swapping them at a call
            // site compiles but stores the values the wrong way round.
            m_ReferencingEquation = Equation;
            m_IDReferenced = ID;
        }
        #endregion

        /*===============================================================================*/
        #region  Public Properties
        /// <summary>
        /// An equation whose definition is the definition of the m_IDReferenced variable...(definition may be [modified]).
        /// </summary>
        public string ReferencingEquation
        {
            get { return m_ReferencingEquation; }
        }


        /// <summary>
        /// The id of the variable this row is being successed to...by the m_ReferencingEquation...(consider...m_ReferencingEquation [uses] = m_IDReferenced).
        /// </summary>
        public string IDReferenced
        {
            // Returns null after disposal, as does ReferencingEquation.
            get { return m_IDReferenced; }
        }
        #endregion

        /*===============================================================================*/
        #region IDisposable Members


        /// <summary>
        /// Clean up the data
        /// </summary>
        private void DisposeUnmanagedResources()
        {
            // Only managed strings are held, so cleanup just drops the references. Repeating it is
            // harmless.
            m_ReferencingEquation = null;
            m_IDReferenced = null;
        }

        /// <summary>
        /// This gets called through deterministic or Non deterministic mechanisms.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Suppressed after cleanup so the runtime does not finalize an object already
            // released.
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// This Dispose function hooks into the .NET environment
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // With disposing false the strings are left as they are.
            if (disposing)
                DisposeUnmanagedResources();
        }
        #endregion
    }
}
