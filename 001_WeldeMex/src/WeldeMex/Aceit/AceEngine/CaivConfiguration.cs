using System;
using System.Linq;
using System.Security.Cryptography;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.Util;
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class CaivConfiguration : NotifyingItemBase, IDisposable
    {
        /*===============================================================================*/
        #region  Public Types & Enums


        public enum StateEnum
        {

            /// <summary>
            /// Values run 0 to 3 in declaration order. Inserting or reordering members renumbers
            /// every member after the change.
            /// </summary>
            Initialize = 0,

            Convergence,

            MaxIters,

            Finished
        };

        /// <summary>
        /// What value is the start of the REAL target??  For calculations of minimum and maximums
        /// </summary>
        public enum TypeOfTarget
        {
            /// <summary>
            /// target is provided
            /// </summary>
            Supplied,
            /// <summary>
            /// target is calculated from row throughput
            /// </summary>
            RowThroughput
        };

        /// <summary>
        /// What type of effort spread bias do we want from this calculation?
        /// </summary>
        [TypeConverter(typeof(WeldeMex.Aceit.Util.Wpf.EnumDescriptionTypeConverter))]
        public enum TypeOfBias
        {
            /// <summary>
            /// Closest to the target value, either over or under.
            /// </summary>
            [Description("Search for closest")]
            FindClosest = 0,
            /// <summary>
            /// Find what we can below the target value (undershoot it)
            /// </summary>
            [Description("Search below target")]
            FindUnder,
            /// <summary>
            /// Find what we can above the target value (overshoot it)
            /// </summary>
            [Description("Search above target")]
            FindOver
        };

        /// <summary>
        /// What type of limit criteria do we want to put on the Estimate?
        /// </summary>
        public enum TypeOfLimit
        {
            /// <summary>
            /// Implicit values are None 0, Minimum 1, Maximum 2 and Both 3. Reordering members
            /// renumbers them.
            /// </summary>
            None,

            Minimum,

            Maximum,

            Both
        };

        /// <summary>
        /// Implicit values are Constant 0, AllYears 1 and FYRange 2, in declaration order.
        /// </summary>
        public enum FYPhasing
        {
            Constant,

            AllYears,

            FYRange
        }

        /// <summary>
        /// What type of limit estimate do we want to put on a row (if rows don't reach it's target)
        /// </summary>
        public enum TypeOfEstimate
        {
            /// <summary>
            /// Estimate it off of the row record itelf
            /// </summary>
            AsRow = 0,
            /// <summary>
            /// Estimate it off of the category record it's attached to
            /// </summary>
            AsCategory = 1
        };
        #endregion


        /// <summary>
        /// Protected so derived classes can read the linked or personal state and the native
        /// options pointer directly.
        /// </summary>
        protected bool m_IsPersonal;

        protected IntPtr m_Options;



        #region  Public Methods
        /// <summary>
        ///  Resets the native options
        /// </summary>
        public void Reset()
        {
            // Keeps this wrapper reachable until the native reset returns.
            NativeEngine.AceCaivOptions_Reset(m_Options);
            GC.KeepAlive(this);
        }



        #endregion


        #region  Public Properties

        /// <summary>
        /// This is whether the options are connected to the linked or personal option sets.
        /// </summary>
        public bool IsLinked
        {
            get { return !this.m_IsPersonal; }
        }


        /// <summary>
        /// This is the # of years to use in CAIV calculations
        /// </summary>
        public int Years
        {
            get
            {
                // Reads the int at offset 0 of the native options block directly rather than
                // through a native getter. It matches what the setter wrote only while the year
                // count is the first 4-byte field there.
                int base1 = System.Convert.ToInt32(Marshal.PtrToStructure(this.m_Options, typeof(int)));
                GC.KeepAlive(this);
                return base1;
            }
            set
            {
                // Unlike the getter, the write goes through the native engine.
                NativeEngine.AceCaivOptions_SetYears(m_Options, value);
                // Holds the wrapper alive until the native setter has returned.
                GC.KeepAlive(this);
            }
        }


        #endregion


        /*===============================================================================*/
        #region  Overrides

        /// <summary>
        /// This dispose function is the same as Close, only it is hooked into the .NET automated cleanup mechanisms.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Native options are released only by an explicit Dispose; with disposing false this
            // does nothing.
            if (disposing)
                DisposeUnmanagedResources();
        }

        /// <summary>
        /// Dispose function, hooks into the .NET environment
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Finalization is suppressed after cleanup, so the runtime does not release the
            // options a second time.
            GC.SuppressFinalize(this);
        }
        #endregion




    }
}
