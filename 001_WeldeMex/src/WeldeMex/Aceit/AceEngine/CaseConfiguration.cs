using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class CaseConfiguration : SecondsTimeConverter, IDisposable
    {
        /// <summary>
        /// Enumerated constants for allocating cost at parent levels (negative numbers indicate level alloc)
        /// </summary>
        public enum AllocationOption
        {
            /// <summary>
            /// Level allocations count down from -1; AtLastWBSLevel (-255) and AtMean (-256) lie
            /// far below, leaving room for deeper levels without collision.
            /// </summary>
            AtFirstWBSLevel = (-1),
            AtSecondWBSLevel = (-2),
            AtThirdWBSLevel = (-3),
            AtLastWBSLevel = (-255),
            AtMean = (-256)
        };

        /// <summary>
        /// Constants to allow grouping by different methods
        /// </summary>
        public enum GroupingActivation
        {
            PassThrough,	// Use the passThrough switch to turn Grouping on/off
            UseGroupSetting,// Use the value entered in the grouping switch
            AlwaysOn,		// Always use grouping
            AlwaysOff		// Never use grouping (passThrough and group setting ignored)
        };

        /// <summary>
        /// Constants that determine how we will use the Activated PEs when EstimatingPEs
        /// </summary>
        public enum ActivatedPEScale
        {
            SetToZero,		// any PEs in the table should be set to zero - not sampled from
            EstimateMean,	// estimate the mean & matching stddev from the distribution & don't sample
            ReportPE,		// any PEs in the table should only be reported in the risk method
        };

        /// <summary>
        /// Inflation Type
        /// </summary>
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum InflationType
        {
            /// <summary>Inflation Relative To Base Year</summary>
            [Description("Base Year")]
            BY = 0,

            /// <summary>Inflation Relative To Then Year of A Specific Element</summary>
            [Description("Then Year")]
            TY = 1,

            /// <summary>Inflation Relative To Same Year of A Specific Element</summary>
            [Description("Same Year")]
            SY = 2,

            /// <summary>
            /// Inflation Relative To The Session BY Default
            /// </summary>
            Default = 99
        };

        /// <summary>
        ///  Discount Method Types
        /// </summary>
        public enum PVDiscountMethodType
        {
            /// <summary>
            /// Discount at Middle of Period
            /// </summary>
            Middle = 1,

            /// <summary>
            /// Discount at End of Period
            /// </summary>
            End = 0,

            /// <summary>
            /// Discount at Start of Period
            /// </summary>
            Start = 2,

            /// <summary>
            /// Count follows Start (2), so it equals 3, the number of methods, only while Start
            /// remains the highest value and is declared last.
            /// </summary>
            Count,
        };

        /// <summary>
        /// Units To Represent Cost In Where Actual Is Default
        /// </summary>
        public enum Units
        {
            /// <summary>
            /// No member uses 1; UseSessionSetting (0) defers to the session, and the unit scales
            /// start at 2.
            /// </summary>
            UseSessionSetting = 0,
            Actual			  = 2, 
            Thousands		  = 3,
            Millions		  = 4,
            Billions		  = 5
        };

        /// <summary>
        /// Value Types That Returned By Engines For Results
        /// </summary>
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum ResultValueType
        {
            /// <summary>
            /// The Description text is the display label for the member; the numeric value is
            /// separate from it.
            /// </summary>
            [Description("Obligation")]
            Obligation = 0,

            [Description("Expenditure")]
            Expenditure = 1,

            [Description("Present Value")]
            PresentValue = 2,

            [Description("Reportable Base Year")]
            ReportableBaseYear = 3
        };

        /// <summary>
        /// Spread methods used to allocate risk amounts over time.
        /// </summary>
        public enum RiskAllocationSpreadMethodEnum
        {
            Prorate = 0,   // Even 'ole proration 
            BackLoad = 1,   // Put all risk at the end
            FrontLoad = 2,   // Put all risk at the beginning
            FullLoad = 3,   // Put above baseline risk in all years
            StretchLoad = 4,   // Like ProRate but allows distribution to cover more years.
        };

        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum SunkAllocationYearCalculationEnum
        {
            /// <summary>
            /// Automatic and Fixed take the implicit values 1 and 2.
            /// </summary>
            [Description("All years")]
            Ignore = 0,              // no calculation 
            [Description("Automatically based on sunk inputs")]
            Automatic,              // do sunk wave front calculation. 
            [Description("After specified year")]
            Fixed,                 // specify year at which to start allocation. 
        };

        public enum RiskMethod
        {
            /// <summary>
            /// Starts at 1, so a zero RiskMethod matches no member.
            /// </summary>
            LatinHypercube = 1
        }

        /// <summary>
        /// The setters below require m_Config to be non-null.
        /// </summary>
        protected unsafe TConfiguration* m_Config = null;
        protected bool m_IsPersonal = false;

        /// <summary>
        /// The CaseConfiguration is always linked to a WorkbookCase Except in rare cases such as istantiating a TPackage object
        /// or during the CreateCase process.  
        /// </summary>
        public bool IsLinked { get { return !m_IsPersonal; } }

        /// <summary>
        /// If this is true we will use 0% complete as the starting point to calculate percent complete for a schedule
        /// </summary>
        public unsafe bool IsUsingFromZeroPercent
        {
            // Write-only; I1 marshals the value as a one-byte bool.
            [param: MarshalAs(UnmanagedType.I1)]
            set
            {
                m_Config->PercCmplStartFromZero(value);
                // KeepAlive after the call keeps this object reachable until the native write
                // finishes.
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// If this is true we will use 100% complete as the ending point to calculate percent complete for a schedule
        /// </summary>
        public unsafe bool IsUsingToHundredPercent
        {
            [param: MarshalAs(UnmanagedType.I1)]
            set
            {
                m_Config->PercCmplStartToHundred(value);
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Release all unmanaged resources associated with this object.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
        {
            // Only the explicit Dispose path releases resources; with disposing false nothing is
            // released.
            if (disposing)
            {
                ReleaseResources();
            }
        }

        /// <summary>
        /// Call our Dispose routine to clean up, then suppress garbage collection since we already did it
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
