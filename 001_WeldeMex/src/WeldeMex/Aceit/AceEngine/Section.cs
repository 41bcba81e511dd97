/*
 * Wraps a native section pointer: it declares description-labelled enums for section and summary
 * types, shows Description from ToString, and frees native memory through ReleaseNative when
 * disposed.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class Section : ObservableBase, IDisposable
    {

        /// <summary>
        /// EnumDescriptionTypeConverter lets bound controls show the Description text instead of
        /// the member name.
        /// </summary>
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum SectionTypeEnum
        {
            [Description("Summary")]
            Summary = 0,
            [Description("WBS")]
            Wbs = 1,
            [Description("Input Variables")]
            InputVariables = 2,
            [Description("Unknown")]
            Unknown = 3
        }

        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum SummaryTypeEnum
        {
            [Description("Not a Summary Section")]
            NotSummary = 0,
            [Description("As Calculated")]
            Summary = 1,
            [Description("Base Year")]
            BY = 2,
            [Description("Then Year")]
            TY = 3,
            [Description("Same Year")]
            SY = 4
        }

        /// <summary>
        /// Only read here: IsLinked exposes its inverse, so the default false means linked.
        /// </summary>
        private Boolean m_IsPersonal = false;
        unsafe private TSection* m_Section = null;

        public Boolean IsLinked
        {
            get { return !m_IsPersonal; }
        }

        public override string ToString()
        {
            return Description;
        }

        /// <summary>
        /// Native memory is freed only when disposing is true.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] Boolean disposing)
        {
            if (disposing)
            {
                // Release Native Memory Here...
                ReleaseNative();
            }
        }

        #region IDisposable Implementation
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
