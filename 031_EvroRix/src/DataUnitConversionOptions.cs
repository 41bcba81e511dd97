namespace EvroRix
{
    /// <summary>
    /// The properties of DataUnitConversionOptions are used for
    /// exporting data into another structured format, such as
    /// XML, or XLS.  This format requires that we specify the
    /// units of our data.  It is a convenient place to store
    /// common export data without explicitly passing the data
    /// between classes, servers, etc.
    /// </summary>
    internal class DataUnitConversionOptions
    {
        // Internal variable so that others within the system can use these.
        private string m_countryCode;
        private string m_units;
        /// <summary>
        /// Earliest birth year, which is 0 after Clear.
        /// </summary>
        private int m_eby;
        private int m_softwareLanguageId;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="countryCode">Data country code</param>
        /// <param name="units">Data units</param>
        /// <param name="eby">Earlies Birthyear</param>
        /// <param name="softwareLanguageId">Language id</param>
        public DataUnitConversionOptions(string countryCode, string units, int eby, int softwareLanguageId)
        {
            // Values are stored exactly as passed, without checks, so null strings can arrive here
            // even though Clear never produces them.
            m_countryCode = countryCode;
            m_units = units;
            m_eby = eby;
            m_softwareLanguageId = softwareLanguageId;
        }

        /// <summary>
        /// Another constructor
        /// </summary>
        public DataUnitConversionOptions()
        {
            // Starts from empty strings and zeros rather than nulls.
            Clear();
        }

        /// <summary>
        /// Data Units in def_units format (Inches, Millimeters, or Text)
        /// </summary>
        public string Units
        {
            get { return m_units; }
            // Any string is kept, since nothing checks it against Inches, Millimeters or Text.
            set { m_units = value; }
        }

        /// <summary>
        /// Data country code
        /// </summary>
        public string CountryCode
        {
            get { return m_countryCode; }
            set { m_countryCode = value; }
        }

        /// <summary>
        /// Earliest birthyear
        /// </summary>
        public int EBY
        {
            get { return m_eby; }
            set { m_eby = value; }
        }

        /// <summary>
        /// Language id for language font gen
        /// </summary>
        public int SoftwareLanguageId
        {
            get { return m_softwareLanguageId; }
            set { m_softwareLanguageId = value; }
        }

        /// <summary>
        /// Clear memory
        /// </summary>
        public void Clear()
        {
            // Resets to empty strings rather than null, but a setter or the four-argument
            // constructor can still bring in null.
            m_countryCode = "";
            m_units = "";
            m_eby = 0;
            m_softwareLanguageId = 0;
        }
    }
}
