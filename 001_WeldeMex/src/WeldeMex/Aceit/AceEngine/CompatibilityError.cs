using System;
using System.ComponentModel;

using WeldeMex.Aceit.AcesFile;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// A compatibility error -- inheriting from this allows us
    /// to have "sub-classes" of errors that work inside of the C code
    /// but allow us to attach extra data to specifc codes.
    /// </summary>
    public class CompatibilityError : IDisposable {
        /// <summary>
        /// Validation Error codes
        /// </summary>
        public enum ErrorCodeEnum {
            /// <summary>
            /// A custom error defined by a derived class
            /// </summary>
            Custom = -1,

            /// <summary>
            /// Extra 'Row type' settings in a data table header range
            /// </summary>
            DataTableMultipleHeaderRows = 0,

            /// <summary>
            /// Extra 'Col type' settings in a data table header range
            /// </summary>
            DataTableMultipleHeaderColumns = 1,

            /// <summary>
            /// Extra 'Cost interpretation' in a data table settings range
            /// </summary>
            DataTableMultipleCostInterpretations = 2,

            /// <summary>
            /// The data table establishes no unique 'Cost interpretation'
            /// </summary>
            DataTableNoCostSettings = 3,

            /// <summary>
            /// Y variable not found
            /// </summary>
            DataTableSYIndependentTable = 4,

            /// <summary>
            /// Y variable is not a vector
            /// </summary>
            DataTableTYNonVector = 5,

            /// <summary>
            /// Section rows without a header
            /// </summary>
            SectionRowWithNoHeader = 6,

            /// <summary>
            /// The section header name row is not the first section row
            /// </summary>
            SectionHeaderNotFirst = 7,

            /// <summary>
            /// A row type that is not allowed in this section
            /// </summary>
            RowNotInSection = 8,

            /// <summary>
            /// A repeated section name
            /// </summary>
            NestedSection = 9,

            /// <summary>
            /// A highlighted section
            /// </summary>
            ColoredSection = 10,

            /// <summary>
            /// A section name without characters
            /// </summary>
            SectionName = 11,

            /// <summary>
            /// No input variable definitions in the file
            /// </summary>
            NoInputVariables = 12,

            /// <summary>
            /// Documentation logged off the Documentation sheet
            /// </summary>
            OffSheetDocumentation = 13,

            /// <summary>
            /// A comment with an unexpected indentation
            /// </summary>
            CommentWithNewIndent = 14,

            /// <summary>
            /// A milestone profile with the same name already exists
            /// </summary>
            MilestoneProfileName = 15,

            /// <summary>
            /// A custom CDF with the same name already exists
            /// </summary>
            CustomCDFName = 16,

            /// <summary>
            /// A data table with the same name already exists
            /// </summary>
            DataTableName = 17,

            /// <summary>
            /// Data that seems to go with the previous rows
            /// </summary>
            OffSheetDataError = 18,

            /// <summary>
            /// A highlighted row
            /// </summary>
            CellHighlight = 19,
        };

        /// <summary>
        /// All fields are set once in the constructor and exposed read-only; only m_Source is
        /// changed later, when ReleaseHandle clears it.
        /// </summary>
        private ErrorCodeEnum m_ErrorCode;
        private SeverityEnum m_Severity;
        private double m_MinimumVersion;
        private int m_HelpID;
        private ItemReference m_Source;

		/// <summary>
		/// Creates a custom compatibility error.
		/// </summary>
		protected CompatibilityError(SeverityEnum Severity, double MinimumVersion, int HelpId, ItemReference Source) {
			m_Source = null;
            // This constructor always assigns Custom (-1), the code reserved for errors defined by
            // a derived class.
            m_ErrorCode = ErrorCodeEnum.Custom;
            m_Severity = Severity;
            m_MinimumVersion = MinimumVersion;
            m_HelpID = HelpId;
            // The reference is held, not copied; ReleaseHandle later disposes it, so the error
            // owns the source's lifetime from here on.
            m_Source = Source;
		}

        /// <summary>
        /// Disposes the source, then drops it; a second call finds null and does nothing, so
        /// Dispose can run more than once.
        /// </summary>
        private void ReleaseHandle() {
            ItemReference source = m_Source;
            if (source != null) {
                // The cast yields null for a source that does not implement IDisposable, and such
                // a source is dropped without disposal.
                IDisposable disposable = source as IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
                // Cleared so Source reads null after disposal and the same reference is never
                // disposed twice.
                m_Source = null;
            }
        }

		/// <summary>
		/// Validation Error codes
		/// </summary>
		public ErrorCodeEnum ErrorCode {
			get {
				return m_ErrorCode;
			}
		}

		/// <summary>
		/// Returns the severity of the error
		/// </summary>
		public SeverityEnum Severity {
			get {
				return m_Severity;
			}
		}

		/// <summary>
		/// Returns the minimum ACE version number for this error object
		/// This allows us to test for certain error conditions that cannot
        /// exists in previous
        /// ACE builds. For example equations errors would never exist in 
        /// ACE 6 files...
		/// </summary>
		public double MinimumVersion {
			get {
				// Being a double, the version compares numerically; for example 7.1 ranks above 7.
				return m_MinimumVersion;
			}
		}

		/// <summary>
		/// Returns the HelpID for this comatibility error
		/// </summary>
		public int HelpID {
			get {
				return m_HelpID;
			}
		}

		/// <summary>
		/// The reference of the row that triggered this error. 
		/// both Row and col maybe DBL_MAX if this error comes from a part of the file
        /// and not from a particular row.
		/// </summary>
		public ItemReference Source {
			get {
				// Null once the error has been disposed.
				return m_Source;
			}
		}


        /// <summary>
        /// Severities
        /// </summary>
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum SeverityEnum {
            /// <summary>
            /// Fatal
            /// </summary>
            [Description("Fatal")]
            Fatal = 0x1,

            /// <summary>
            /// Warning
            /// </summary>
            [Description("Warning")]
            Warning = 0x2,

            /// <summary>
            /// Information
            /// </summary>
            [Description("Information")]
            Information = 0x3
        };


        /// <summary>
        /// Releases the unmanaged resources used by this object and
        /// optionally disposes the managed resources.
        /// </summary>
        /// <param name="disposing">Whether disposing was called</param>
        protected virtual void Dispose(bool disposing) {
            if (disposing) {
                // Only an explicit Dispose releases the source reference.
                ReleaseHandle();
            }

        }

        #region IDisposable Implementation

        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        public void Dispose() {
            Dispose(disposing: true);
            GC.SuppressFinalize(obj: this);
        }    
    
    #endregion
    }
}
