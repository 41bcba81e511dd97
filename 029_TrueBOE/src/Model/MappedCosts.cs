namespace TrueBOE.Model
{
    /// <summary>
    /// Mapped costs in a structure
    /// </summary>
    public class MappedCosts
    {
        #region Property definitions

        /// <summary>
        /// Backing object for the DirectCost property.
        /// </summary>
        private double _MappedDirectCost;
        /// <summary>
        /// The setters store any double without a check, so negative, NaN or infinite amounts are
        /// kept as given. Amounts are binary floating point, so sums can drift: 0.1 + 0.2 gives
        /// 0.30000000000000004.
        /// </summary>
        public double MappedDirectCost
        {
            get => _MappedDirectCost;
            set => _MappedDirectCost = value;
        }

        /// <summary>
        /// Backing object for the FringeCost property.
        /// </summary>
        private double _MappedFringeCost;
        public double MappedFringeCost
        {
            get => _MappedFringeCost;
            set => _MappedFringeCost = value;
        }

        /// <summary>
        /// Backing object for the OverheadCost property.
        /// </summary>
        private double _MappedOverheadCost;
        public double MappedOverheadCost
        {
            get => _MappedOverheadCost;
            set => _MappedOverheadCost = value;
        }

        /// <summary>
        /// Backing object for the OvertimeCost property.
        /// </summary>
        private double _MappedOvertimeCost;
        public double MappedOvertimeCost
        {
            get => _MappedOvertimeCost;
            set => _MappedOvertimeCost = value;
        }

        /// <summary>
        /// Backing object for the MaterialBurdenCost property.
        /// </summary>
        private double _MappedMaterialBurdenCost;
        public double MappedMaterialBurdenCost
        {
            get => _MappedMaterialBurdenCost;
            set => _MappedMaterialBurdenCost = value;
        }

        /// <summary>
        /// Backing object for the G and A property.
        /// </summary>
        private double _MappedGA;
        public double MappedGA
        {
            get => _MappedGA;
            set => _MappedGA = value;
        }

        /// <summary>
        /// Backing object for the COM property.
        /// </summary>
        private double _MappedCOM;
        public double MappedCOM
        {
            get => _MappedCOM;
            set => _MappedCOM = value;
        }

        /// <summary>
        /// Backing object for the Fee or Profit property.
        /// </summary>
        private double _MappedFeeOrProfit;
        public double MappedFeeOrProfit
        {
            get => _MappedFeeOrProfit;
            set => _MappedFeeOrProfit = value;
        }


        #endregion
        /// <summary>
        /// Zeroing goes through Clear so that a new holder and a reset holder start from the same
        /// state.
        /// </summary>
        public MappedCosts()
        {
            Clear();
        }
        /// <summary>
        /// Resets all eight categories to zero. A category added to this class must also be zeroed
        /// here, or it keeps its previous amount after a reset.
        /// </summary>
        public void Clear()
        {
            MappedFringeCost = 0;
            MappedDirectCost = 0;
            MappedOvertimeCost = 0;
            MappedOverheadCost = 0;
            MappedMaterialBurdenCost = 0;
            MappedGA = 0;
            MappedCOM = 0;
            MappedFeeOrProfit = 0;
        }

    }
}
