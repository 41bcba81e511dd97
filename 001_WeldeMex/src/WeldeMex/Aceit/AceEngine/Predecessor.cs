using System;
using System.Linq;
using System.Security.Cryptography;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// A Predecessor Base
    /// </summary>
    public class Predecessor : IDisposable
    {
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// The column this predecessor is used in
        /// </summary>
        private int m_ColUsingID;

        /// <summary>
        /// The description of the row
        /// </summary>
        private string m_Description;

        /// <summary>
        /// Represents the variable name of the predecessor
        /// </summary>
        private string m_ID;

        /// <summary>
        /// Determines if the predessor is a UDF
        /// </summary>
        private bool m_IsUDF;

        /// <summary>
        /// corresponds to hasDirectChildren
        /// </summary>
        private bool m_IsChild;

        /// <summary>
        /// Determines if the predecessor is in the column or in it's parent, 
        /// or inherited from the top of the category tree.
        /// </summary>
        private bool m_IsColumn;

        /// <summary>
        /// This is the row pointer itself
        /// </summary>
        private Row m_RowPredecessor;

        #endregion
        /*===============================================================================*/
        #region  Construction/Destruction

        /// <summary>
        /// This constructor does a straignt copy of the native data quickly for re-use...it also creates our 'Row' reference.
        /// </summary>
        /// <param name="Source">The source engine object</param>
        public Predecessor(Predecessor Source)
        {
            // Source must not be null. The strings are shared rather than copied, which is
            // harmless because strings are immutable.
            m_Description = Source.m_Description;
            m_ID = Source.m_ID;
            m_ColUsingID = Source.m_ColUsingID;
            m_IsUDF = Source.m_IsUDF;
            m_IsChild = Source.m_IsChild;
            m_IsColumn = Source.m_IsColumn;

            // The row is wrapped in a new Row, so each Predecessor owns its own Row object.
            // Disposing one predecessor does not dispose the other's Row. A disposed Source has a
            // null row, and that null is passed to Row as it is.
            m_RowPredecessor = new Row(Source.m_RowPredecessor);

        }
        #endregion


        /*===============================================================================*/
        #region  Public Properties

        /// <summary>
        /// Gets the description of this predecessor
        /// </summary>
        public string Description
        {
            get { return m_Description; }
        }


        /// <summary>
        /// Gets the ID of this predecessor
        /// </summary>
        public string ID
        {
            get { return m_ID; }
        }


        /// <summary>
        /// Gets the column that this predecessor is under
        /// </summary>
        public int ColUsingID
        {
            get { return m_ColUsingID; }
        }


        /// <summary>
        /// Returns true if this predecessor is UDF (calculation driven) rather than
        /// a Primitive
        /// </summary>
        public bool IsUDF
        {
            get { return m_IsUDF; }
        }


        /// <summary>
        /// Returns true if the predecessor is a child of it's parent...a child of the same column.
        /// </summary>
        public bool IsChild
        {
            get { return m_IsChild; }
        }


        /// <summary>
        /// Returns true if the predecessor is found in the same column as itself or it's parent...false
        /// if parent
        /// </summary>
        public bool IsColumn
        {
            get { return m_IsColumn; }
        }


        /// <summary>
        /// This is the row itself
        /// </summary>
        public Row Row
        {
            // Returns null once this predecessor has been disposed.
            get { return m_RowPredecessor; }
        }
        #endregion


        /*===============================================================================*/
        #region IDisposable Members


        /// <summary>
        /// Clean up the data
        /// </summary>
        private void DisposeUnmanagedResources()
        {
            // After disposal, Description and ID return null.
            m_Description = null;
            m_ID = null;

            // The null check and the reset below make a second Dispose harmless, because the row
            // is found null and skipped.
            if (m_RowPredecessor != null)
                m_RowPredecessor.Dispose();
            m_RowPredecessor = null;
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
            // The row is disposed only on an explicit Dispose; with disposing false this does
            // nothing.
            if (disposing)
                DisposeUnmanagedResources();
        }

        #endregion
    }
}
