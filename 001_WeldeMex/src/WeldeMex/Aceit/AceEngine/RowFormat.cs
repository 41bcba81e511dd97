using System;
using System.ComponentModel;
using WeldeMex.Aceit.Util.Wpf;


namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// Formatting information for RowFormat
    /// </summary>
    public partial class RowFormat : ObservableNativeObject, IDisposable {
        /// <summary>
        /// Every getter hands this pointer to the engine, so it has to stay valid for as long as
        /// the wrapper is in use.
        /// </summary>
        private unsafe TSmartRowFormat* m_Format; //No need to track Collection membership -- it's not used.

        /// <summary>
        /// The format types (availe in format dialog settings)
        /// </summary>
        public enum FormatType {
            /// <summary>
            /// Default
            /// </summary>
            Default,

            /// <summary>
            /// Cost (dollars)
            /// </summary>
            Cost,

            /// <summary>
            /// Non-cost (percent, etc.)
            /// </summary>
            NonCost,

            /// <summary>
            /// Date
            /// </summary>
            Date,
        };

        /// <summary>
        /// Formatting units
        /// </summary>
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum FormatUnits {
            /// <summary>
            /// (use session settings)
            /// </summary>
            [Description(description: "(Session Units)")]
            UseSessionSetting = 0,

            /// <summary>
            /// (use row reporting unit)
            /// </summary>
            [Description(description: "(Row Units)")]
            UseRowSetting = 1,

            /// <summary>
            /// actual ($ or count)
            /// </summary>
            [Description(description: "Actual")]
            Actual,

            /// <summary>
            /// thousands ($K or #K)
            /// </summary>
            [Description(description: "K - Thousands")]
            Thousands,

            /// <summary>
            /// millions ($M or #M)
            /// </summary>
            [Description(description: "M - Millions")]
            Millions,

            /// <summary>
            /// billions ($B or #B)
            /// </summary>
            [Description(description: "B - Billions")]
            Billions,
        };

        /// <summary>
        /// Gets a value indicating whether the format is linked.
        /// Always false; setting it has no effect.
        /// </summary>
        public bool IsLinked {
            get { return false; }
            // Assignments are ignored rather than rejected, so a caller that sets this never gets
            // an exception.
            set {}
        }

        /// <summary>
        /// Gets the unit settings to use to format
        /// the row contents.
        /// </summary>
        public CaseConfiguration.Units Units {
            get {
                unsafe {
                    // The engine's raw integer is cast straight to the enum with no range check,
                    // so a code outside CaseConfiguration.Units comes through as an undefined
                    // member.
                    CaseConfiguration.Units ret = (CaseConfiguration.Units)TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatUnits(m_Format);
                    // KeepAlive keeps this wrapper reachable until the native call returns, so
                    // nothing tied to its collection can run while the engine still reads
                    // m_Format.
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Gets the unit settings that override the row's defined
        /// units.
        /// </summary>
        public FormatUnits OverrideUnits {
            get {
                unsafe {
                    // The raw unit code is cast to FormatUnits, whose first two members are pinned
                    // at 0 and 1; Actual through Billions follow as 2 to 5.
                    FormatUnits ret = (FormatUnits)TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatUnits(m_Format);
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether we need to show a comma
        /// separator between 1000s
        /// </summary>
        public bool HasSeparator {
            get {
                unsafe {
                    bool ret = TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatHasSeparator(m_Format);
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether we need to show a
        /// decimal point (because of our precision), adding 
        /// one extra digit if so.
        /// </summary>
        public bool HasDecimal {
            get {
                unsafe {
                    bool ret = TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatHasDecimal(m_Format);
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Gets the minimum number of decimal digits
        /// that we print to this non-normalized column.
        /// </summary>
        /// <remarks>This includes the trailing zeroes that
        /// make all columns the same precision regardless
        /// of row data</remarks>
        public short Precision {
            get {
                unsafe {
                    // The native precision is narrowed to short; in an unchecked context a value
                    // above 32767 wraps instead of throwing.
                    short ret = (short)TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatPrecision(m_Format);
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Gets the base year for the row's escalation.
        /// </summary>
        public short BaseYear {
            get {
                unsafe {
                    // Same narrowing as Precision; a four-digit year fits well inside short.
                    short ret = (short)TICEInflator.InflatorFFI.RowFormatFFI.GetRowFormatBaseYear(m_Format);
                    GC.KeepAlive(this);
                    return ret;
                }
            }
        }

        /// <summary>
        /// Releases the unmanaged resources used by this object and
        /// optionally disposes the managed resources.
        /// </summary>
        /// <param name="disposing">Whether disposing was called</param>
        protected virtual void Dispose(bool disposing) {
            // Only an explicit Dispose releases the native handle; a call with disposing false
            // does nothing here.
            if (disposing) {
                ReleaseHandle();
            }
            
        }

        #region IDispose implementation
        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        public void Dispose() {
            Dispose(disposing: true);
            // Once the handle is released there is nothing left for finalization, so it is
            // suppressed.
            GC.SuppressFinalize(obj: this);
        }

        #endregion
    }
}
