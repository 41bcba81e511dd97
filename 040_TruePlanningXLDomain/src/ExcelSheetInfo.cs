using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Data structure describing the data to be used in the Excel finding sheets.
    /// </summary>
    public class ExcelSheetInfo
    {
        /// <summary>
        /// The constructors only set this field, so the Preferences reference a sheet is built with
        /// stays for the sheet's lifetime.
        /// </summary>
        public readonly Preferences myPref;
        // constructor

        /// <summary>
        /// Constructor with Preferences passed in.
        /// </summary>
        /// <param name="inPref">Preferences</param>
        public ExcelSheetInfo(Preferences inPref)
        { 
            myPref = inPref;
            // Both constructors create CmdParameters, so callers can read CmdParameters.TextOnly
            // without a null check unless the property is later set to null.
            CmdParameters = new CmdParameters();
        }

        /// <summary>
        /// Constructor with Preferences and Excel data passed in.
        /// </summary>
        /// <param name="inPref">Preferences</param>
        /// <param name="inData">Excel data</param>
        public ExcelSheetInfo(Preferences inPref, ExcelData inData)
        {
            myPref = inPref;
            // EData is left null when the one-argument constructor is used.
            EData = inData;
            CmdParameters = new CmdParameters();
        }

        /// <summary>
        /// Gets or sets the sheet identifier.
        /// </summary>
        /// <value>The sheet identifier.</value>
        public string SheetId
        { get; set; }

        /// <summary>
        /// Sets the name of the sheet.
        /// </summary>
        /// <value>The name of the sheet.</value>
        public string SheetName
        { private get; set; }
        
        /// <summary>
        /// Gets or sets the command.
        /// </summary>
        /// <value>The command.</value>
        public string Command
        { get; set; }

        /// <summary>
        /// Gets or sets the Excel data.
        /// </summary>
        /// <value>The e data.</value>
        public ExcelData EData
        { get; set; }

        /// <summary>
        /// Gets or sets the command data.
        /// </summary>
        /// <value>The command data.</value>
        public string CmdData
        { get; set; }

        /// <summary>
        /// Gets or sets the full name of the sheet.
        /// </summary>
        /// <value>The full name of the sheet.</value>
        public string FullSheetNameInfo
        { get; set; }
        /// <summary>
        /// Gets or sets the command parameters.
        /// </summary>
        /// <value>The command parameters.</value>
        public CmdParameters CmdParameters
        { get; set; }

        /// <summary>
        /// Gets the name of the sheet. Returns the SheetId if the SheetName is null.
        /// </summary>
        /// <returns></returns>
        public string GetSheetName()
        {
            // SheetName has no public getter, so this method is the only way callers read it back.
            string tempName = SheetName;
            // An empty name counts as missing too, so a sheet given "" is named by its SheetId,
            // which may itself be null.
            if (String.IsNullOrEmpty(SheetName))
            { tempName = SheetId; }
            return tempName;
        }
    }

    /// <summary>
    /// Class used to passin parameters to command dispencer.
    /// </summary>
    public class CmdParameters
    {
        /// <summary>
        /// Get or Set the TextOnly attribute.
        /// </summary>
        /// <value>
        ///   <c>true</c> if [text only]; otherwise, <c>false</c>.
        /// </value>
        public bool TextOnly
        { get; set; }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public CmdParameters()
        {
            // False is already the default for bool; setting it here makes the default explicit.
            TextOnly = false;
        }
    }

    /// <summary>
    /// Data structure to describe the header in the Excel sheets.
    /// </summary>
    public class Header
    {
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        { get; set; }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        /// <value>The type.</value>
        public string Type
        { get; set; }
    }

}
