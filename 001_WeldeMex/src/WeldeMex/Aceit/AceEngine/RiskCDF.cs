using System;

using WeldeMex.Aceit.AceEngine.Wpf.Converters;


namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// A custom cumulative distribution function (CDF) specification
    /// </summary>
    public partial class RiskCDF : NotifyingNativeHandle, IOffSheetItem, IDisposable {
        private unsafe TRiskCDFSpec* m_Spec;
        private bool m_IsPersonal;

        /// <summary>
        /// Creates a wrapper around an existing CDF specification
        /// </summary>
        public unsafe RiskCDF(TRiskCDFSpec* Spec) : this(Spec, false) {
        }

        /// <summary>
        /// Max name length
        /// </summary>
        public static int MaxNameLength {
            get {
                return 100;
            }
        }

        /// <summary>
        /// Gets or sets whether the distribution is discrete
        /// </summary>
        public unsafe bool IsDiscrete {
            get {
                // The CDF pointer is reinterpreted as a TRiskSpecification* for the shared
                // specification calls; discreteness is read as whether a special risk preset is
                // set.
                bool ret = TICEInflator.InflatorFFI.RiskSpecificationFFI.HasSpecialRiskPreset((TRiskSpecification*)m_Spec);
                GC.KeepAlive(this);
                return ret;
            }
            set {
                // The write and the notification happen only when the value differs, so assigning
                // the current value raises no PropertyChanged.
                if (value != TICEInflator.InflatorFFI.RiskSpecificationFFI.HasSpecialRiskPreset((TRiskSpecification*)m_Spec)) {
                    if (value) {
                        // Discreteness is stored as the IsDiscrete parameter set to YesPreset.
                        TICEInflator.InflatorFFI.RiskSpecificationFFI.SetValueByParm((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.kpIsDiscrete, TRiskParameter.TPreset.ppYesPreset, 0);
                    }
                    else {
                        // NoPreset on the same parameter turns discreteness off.
                        TICEInflator.InflatorFFI.RiskSpecificationFFI.SetValueByParm((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.kpIsDiscrete, TRiskParameter.TPreset.ppNoPreset, 0);
                    }

                    OnPropertyChanged("IsDiscrete");
                }
                // Runs on both paths, after the last native call.
                GC.KeepAlive(this);
            }
        }
        /// <summary>
        /// Releases the unmanaged resources used by this object and
        /// optionally disposes the managed resources.
        /// </summary>
        /// <param name="disposing">Whether disposing was called</param>
        protected virtual void Dispose(bool disposing) {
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
            GC.SuppressFinalize(obj: this);
        }

        #endregion
    }
}
