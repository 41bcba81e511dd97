using System;
using WeldeMex.Aceit.Util.Wpf;


namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// Contains risk parameter values
    /// </summary>
    public partial class RiskParameter : NotifyingNativeObject2, IDisposable {
        /// <summary>
        /// The KindOf settings
        /// </summary>
        public enum KindOfEnum {
            /// <summary>
            /// To indicate a uninitialized parameter
            /// </summary>
            Unknown = 0x00,

            /// <summary>
            /// Distribution form, use variant xrstrParm
            /// for Form value.
            /// </summary>
            Form = 0x01,

            /// <summary>
            /// Presidence)
            /// </summary>
            PEPosition = Form + 0x01,

            /// <summary>
            /// The Mode of the distribution.
            /// </summary>
            ModeValue = PEPosition + 0x01,

            /// <summary>
            /// Mode value vs. BLE (relative presdience)
            /// </summary>
            ModeRelativePE = ModeValue + 0x01,

            /// <summary>
            /// Mode value vs. Low-High Range (percentil)
            /// </summary>
            ModePercentile = ModeRelativePE + 0x01,

            /// <summary>
            /// Mean of the distribution.
            /// </summary>
            MeanValue = ModePercentile + 0x01,

            /// <summary>
            /// Mean value vs. BLE (relative presdience)
            /// </summary>
            MeanRelativePE = MeanValue + 0x01,

            /// <summary>
            /// Median of the distribution.
            /// </summary>
            MedianValue = MeanRelativePE + 0x01,

            /// <summary>
            /// Median value vs. BLE (relative presdience)
            /// </summary>
            MedianRelativePE = MedianValue + 0x01,

            /// <summary>
            /// Low of the distribution.
            /// </summary>
            LowValue = MedianRelativePE + 0x01,

            /// <summary>
            /// Low value vs. BLE (relative presdience)
            /// </summary>
            LowRelativePE = LowValue + 0x01,

            /// <summary>
            /// Low Value vs. BLE (percentil)
            /// </summary>
            LowPercentile = LowRelativePE + 0x01,

            /// <summary>
            /// High of the distribution.
            /// </summary>
            HighValue = LowPercentile + 0x01,

            /// <summary>
            /// High value vs. BLE (relative presdience)
            /// </summary>
            HighRelativePE = HighValue + 0x01,

            /// <summary>
            /// HighPercentile
            /// </summary>
            HighPercentile = HighRelativePE + 0x01,

            /// <summary>
            /// Alpha of the distribution.
            /// </summary>
            Alpha = HighPercentile + 0x01,

            /// <summary>
            /// Beta of the distribution.
            /// </summary>
            Beta = Alpha + 0x01,

            /// <summary>
            /// Weibull Shape
            /// </summary>
            WeibullShape = Beta + 0x01,

            /// <summary>
            /// Weibull Scale
            /// </summary>
            WeibullScale = WeibullShape + 0x01,

            /// <summary>
            /// Adjusted (Along with the std. dev )
            /// </summary>
            AdjSE = WeibullScale + 0x01,

            /// <summary>
            /// Coefficient of varioation
            /// </summary>
            CVValue = AdjSE + 0x01,

            /// <summary>
            /// Standard deviation
            /// </summary>
            StdDevValue = CVValue + 0x01,

            /// <summary>
            /// StdDev. value vs. BLE (relative presdience)
            /// </summary>
            StdDevRelativePE = StdDevValue + 0x01,

            /// <summary>
            /// Spread of the data, use variant xrstrParm
            /// for Spsread value.
            /// </summary>
            Spread = StdDevRelativePE + 0x01,

            /// <summary>
            /// Skew, use variant xrstrParm for Skew value.
            /// </summary>
            Skew = Spread + 0x01,

            /// <summary>
            /// Reference cell
            /// </summary>
            Reference = Skew + 0x01,

            /// <summary>
            /// Correlation penalty
            /// </summary>
            Penalty = Reference + 0x01,

            /// <summary>
            /// Comparable RowID for Role
            /// </summary>
            GroupID = Penalty + 0x01,

            /// <summary>
            /// Comparable Group Name for Role
            /// </summary>
            GroupStr = GroupID + 0x01,

            /// <summary>
            /// Random Seed Value...
            /// </summary>
            RandomSeed = GroupStr + 0x01,

            /// <summary>
            /// Truncate Value
            /// </summary>
            TruncateValue = RandomSeed + 0x01,

            /// <summary>
            /// Whether the error is additive
            /// </summary>
            IsAdditiveError = TruncateValue + 0x01,

            /// <summary>
            /// Off or on.. for certain things
            /// like discrete or not
            /// </summary>
            IsDiscrete = IsAdditiveError + 0x01,

            /// <summary>
            /// DegreeOfFreedom
            /// </summary>
            DegreeOfFreedom = IsDiscrete + 0x01,

            /// <summary>
            /// High Truncate Value
            /// </summary>
            HighTruncateValue = DegreeOfFreedom + 0x01,

            /// <summary>
            /// Risk.Add(KindOf=RiskEnabled,...) returns current value of RiskEnabled,
            /// setting to RiskEnabled,RiskOn enables use of RiskParameter for correlation and simulation
            ///           to RiskEnabled,RiskOff disables use of RiskParameter for correlation and simulation
            /// </summary>
            RiskEnabled = HighTruncateValue + 0x01,

            /// <summary>
            /// Similar to Group for Role but pertains to Column entries in tables like Ground Rules
            /// Groups are used to show varying K values for different types of Equations within same
            /// general cost category
            /// </summary>
            GroupOn = RiskEnabled + 0x01,
        };

        /// <summary>
        /// Presets
        /// </summary>
        public enum PresetEnum {
            /// <summary>
            /// Each preset is sent to the engine by its integer value (see GetPresetString), so the
            /// order must match the native TPreset; inserting or moving a member shifts every later
            /// value.
            /// </summary>
            NotPreset = 0x00,

            /// <summary>
            /// PEMode through PEUndefined take the values 1 to 6.
            /// </summary>
            PEMode,

            PEMean,

            PEMedian,

            PELow,

            PEHigh,

            PEUndefined,

            /// <summary>
            /// SPLow through SPHigh take the values 7 to 9.
            /// </summary>
            SPLow,

            SPMedium,

            SPHigh,

            /// <summary>
            /// SKLeft through SKRight take the values 10 to 12.
            /// </summary>
            SKLeft,

            SKCenter,

            SKRight,

            /// <summary>
            /// YesPreset (13) and NoPreset (14) are the presets RiskCDF.IsDiscrete writes for the
            /// IsDiscrete parameter.
            /// </summary>
            YesPreset,

            NoPreset,

            /// <summary>
            /// OnPreset is 15 and OffPreset 16; GeneralConstant follows as 17 and ExactRisk ends
            /// the list at 30.
            /// </summary>
            OnPreset,

            OffPreset,

            /// <summary>
            /// General Constant
            /// </summary>
            GeneralConstant,

            /// <summary>
            /// Xref to a row, limiting a critical range value
            /// </summary>
            DominantRow,

            /// <summary>
            /// no Risk
            /// </summary>
            NoRisk,

            /// <summary>
            /// Uniform Risk Range
            /// </summary>
            UniformRisk,

            /// <summary>
            /// Triangular Risk Range
            /// </summary>
            TriangularRisk,

            /// <summary>
            /// Beta Risk
            /// </summary>
            BetaRisk,

            /// <summary>
            /// Normal Risk
            /// </summary>
            NormalRisk,

            /// <summary>
            /// LogNormal Risk
            /// </summary>
            LogNormalRisk,

            /// <summary>
            /// LogT Risk
            /// </summary>
            LogTRisk,

            /// <summary>
            /// Weibull Risk
            /// </summary>
            WeibullRisk,

            /// <summary>
            /// T risk
            /// </summary>
            TRisk,

            /// <summary>
            /// Beta Pert risk
            /// </summary>
            BetaPertRisk,

            /// <summary>
            /// Risk based on custom CDF
            /// </summary>
            CDFRisk,

            /// <summary>
            /// Exact Value Simulation
            /// </summary>
            ExactRisk,
        };

        /// <summary>
        /// Skew value for a left-skewed distribution
        /// </summary>
        public static double LEFT_SKEW = TICEInflator.TICEINFLATOR_LEFT_SKEW;

        /// <summary>
        /// Skew value for a centered distribution
        /// </summary>
        public static double CENTER_SKEW = TICEInflator.TICEINFLATOR_CENTER_SKEW;

        /// <summary>
        /// Skew value for a right-skewed distribution
        /// </summary>
        public static double RIGHT_SKEW = TICEInflator.TICEINFLATOR_RIGHT_SKEW;

        /// <summary>
        /// Dbl Unknown
        /// </summary>
        public static double UNASSIGNED = TICEInflator.TICEINFLATOR_UNASSIGNED;

		/// <summary>
		/// The underlying risk parameter pointer.
		/// </summary>
		private unsafe TRiskParameter* m_RiskParameter;

        private bool m_IsPersonal;

        /// <summary>
        /// Sets the kind of the parameter.
        /// </summary>
        public unsafe KindOfEnum Kind {
            get { return (KindOfEnum)(int)TICEInflator.InflatorFFI.RiskParameterFFI.GetKind(m_RiskParameter); }
            set {
                // The kind crosses to the native TKindOf by integer value, so KindOfEnum must keep
                // the engine's numbering; because each member is defined as the previous plus
                // 0x01, inserting one shifts all later values (GroupOn is 37).
                TICEInflator.InflatorFFI.RiskParameterFFI.SetKind(m_RiskParameter, (TRiskParameter.TKindOf)(int)value);
                // There is no check that the kind actually changed, so every assignment raises
                // both notifications.
                OnPropertyChanged("Kind");
                // Listeners of Equation are notified together with Kind on every set.
                OnPropertyChanged("Equation");
                // Placed after the native call and the notifications, so the wrapper stays
                // reachable through all of them.
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Gets the value of the parameter, using the unassigned value as basis.
        /// </summary>
        public unsafe double Value {
            get {
                // This is GetValue with UNASSIGNED as the basis; the result is whatever the engine
                // returns for that basis.
                double ret = TICEInflator.InflatorFFI.RiskParameterFFI.GetValue(m_RiskParameter, TICEInflator.TICEINFLATOR_UNASSIGNED);
                GC.KeepAlive(this);
                return ret;
            }
        }

        /// <summary>
        /// Gets the kind of string for a particular kind enum
        /// </summary>
        /// <param name="ParamKind">The parameter kind for which to get the string</param>
        /// <returns>The display string for the parameter kind</returns>
        public unsafe static string GetKindString(KindOfEnum ParamKind) {
            // new string copies the null-terminated native text into a managed string, so the
            // result does not depend on the native buffer afterwards; no instance pointer is
            // involved, so no KeepAlive is needed.
            return new string(TICEInflator.InflatorFFI.RiskParameterFFI.GetKindStringP((TRiskParameter.TKindOf)(int)ParamKind));
        }

        /// <summary>
        /// Gets the kind of string for a particular preset enum
        /// </summary>
        /// <param name="Value">The preset for which to get the string</param>
        /// <returns>The display string for the preset</returns>
        public unsafe static string GetPresetString(PresetEnum Value) {
            // Presets are converted by integer value, the same way kinds are, so PresetEnum order
            // must follow TPreset.
            return new string(TICEInflator.InflatorFFI.RiskParameterFFI.GetPresetStringP((TRiskParameter.TPreset)(int)Value));
        }

        /// <summary>
        /// Gets the value of the parameter relative to a basis.
        /// </summary>
        /// <param name="Basis">The basis value</param>
        /// <returns>The parameter value</returns>
        public unsafe double GetValue(double Basis) {
            // The basis goes through unchanged; the Value property is this call with UNASSIGNED.
            double ret = TICEInflator.InflatorFFI.RiskParameterFFI.GetValue(m_RiskParameter, Basis);
            GC.KeepAlive(this);
            return ret;
        }

        /// <summary>
        /// Releases the unmanaged resources used by this object and
        /// optionally disposes the managed resources.
        /// </summary>
        /// <param name="disposing">Whether disposing was called</param>
        protected virtual void Dispose(bool disposing) {
            if (disposing) {
                // Only an explicit Dispose releases the native handle.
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
