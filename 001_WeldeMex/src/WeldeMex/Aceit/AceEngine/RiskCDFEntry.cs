using System;

using WeldeMex.Aceit.AceEngine.Wpf.Converters;
using WeldeMex.Aceit.Util.Wpf;


namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// An irregular distribution parameter entry.
    /// </summary>
    public partial class RiskCDFEntry : ObservableNativeHandle, IDisposable {
        private unsafe TRiskCDFEntry* m_Entry;
        private bool m_IsPersonal;

        /// <summary>
        /// Creates an entry from a confidence and a multiplier, without a value.
        /// </summary>
        /// <param name="NewConf">The confidence</param>
        /// <param name="NewMultiplier">The multiplier</param>
        public RiskCDFEntry(double NewConf, double NewMultiplier)
            : this(NewConf, NewMultiplier, double.NaN) {
        }

        /// <summary>
        /// Gets or sets the confidence as a fraction of one.
        /// </summary>
        public double Confidence {
            get {
                // A stored 95 reads as 0.95; NaN survives the division, so an unset percent reads
                // as NaN here too.
                return ConfidencePercent / 100.0;
            }
            set {
                // Setting NaN gives NaN, which the percent setter stores as empty text.
                ConfidencePercent = value * 100.0;
            }
        }

        /// <summary>
        /// Gets or sets the confidence in percent; NaN when not set.
        /// </summary>
        public double ConfidencePercent {
            get {
                // The text is the stored form; null or empty means not set and reads back as NaN.
                if (string.IsNullOrEmpty(ConfidencePercentText)) {
                    return double.NaN;
                }

                return Convert.ToDouble(ConfidencePercentText);
            }
            set {
                if (double.IsNaN(value)) {
                    // NaN is stored as empty text, not as "NaN", so that the getter's empty check
                    // gives it back as NaN.
                    ConfidencePercentText = string.Empty;
                }
                else {
                    // Convert.ToString uses the current culture, so 95.5 becomes "95,5" in a
                    // comma-decimal culture; the getter parses with the same culture.
                    ConfidencePercentText = Convert.ToString(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the value; NaN when not set.
        /// </summary>
        public double Value {
            get {
                if (string.IsNullOrEmpty(ValueText)) {
                    return double.NaN;
                }

                // Same parsing rules as ConfidencePercent.
                return Convert.ToDouble(ValueText);
            }
            set {
                if (double.IsNaN(value)) {
                    ValueText = string.Empty;
                }
                else {
                    ValueText = Convert.ToString(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the multiplier; NaN when not set.
        /// </summary>
        public double Multiplier {
            get {
                if (string.IsNullOrEmpty(MultiplierText)) {
                    return double.NaN;
                }

                // Same parsing rules as ConfidencePercent.
                return Convert.ToDouble(MultiplierText);
            }
            set {
                if (double.IsNaN(value)) {
                    MultiplierText = string.Empty;
                }
                else {
                    MultiplierText = Convert.ToString(value);
                }
            }
        }

        /// <summary>
        /// Releases the unmanaged resources used by this object and
        /// optionally disposes the managed resources.
        /// </summary>
        /// <param name="disposing">Whether disposing was called</param>
        protected virtual void Dispose(bool disposing) {
        }

        #region IDispose implementation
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
