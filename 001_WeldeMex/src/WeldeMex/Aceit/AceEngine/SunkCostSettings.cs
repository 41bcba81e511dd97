/*
 * Defines the choices for how sunk costs combine with estimates and how to-go years are adjusted;
 * both enums are shown through their Description text by EnumDescriptionTypeConverter. TotalType
 * reads and writes the first int of an unmanaged TSunkRow record.
 */
using System.ComponentModel;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine
{
    public class SunkCostSettings
    {
        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum TotalTypeEnum
        {
            [Description("add sunk costs to estimated costs in to-go years")]
            Sum,
            [Description("adjust to-go years to maintain original total")]
            Fixed,
            [Description("adjust to-go years using sunk to estimate ratio")]
            Scale
        }

        [TypeConverter(typeof(EnumDescriptionTypeConverter))]
        public enum ToGoAdjustmentTypeEnum
        {
            [Description("Prorate")]
            Prorate,
            [Description("Last Sunk")]
            LastSunk,
            [Description("Peak Sunk")]
            PeakSunk,
        }

        /// <summary>
        /// TotalType dereferences this pointer directly, so it must point at a live TSunkRow record
        /// before the property is used.
        /// </summary>
        unsafe private TSunkRow* m_SunkRow;

        public unsafe TotalTypeEnum TotalType
        {
            get
            {
                // The stored int is cast straight to the enum (Sum 0, Fixed 1, Scale 2). Other
                // values come through unchecked as undefined enum values.
                int totalType = *(int*)m_SunkRow;
                return (TotalTypeEnum)totalType;
            }
            set
            {
                *(int*)m_SunkRow = (int)value;
            }
        }
    }
}
