/*
 * Holds only public string constants, with no state or methods. They give the feature names a
 * message's options can use, the literal values true and false, and the keywords grouped for the
 * XML form of those options.
 */
using System;

namespace TPMidShared
{
    /// <include file='Include/messageFormat.xml' path='message/structure/messageOptions/*'/>
    public class MessageOptions
    {
        #region Features Attributes
        /// <summary>
        /// Some values differ from their constant names; FEATURE_CODEFDISPNAME holds
        /// "CostObjectName". Refer to the constant rather than rebuilding the text from its name.
        /// </summary>
        public const String FEATURE_APPLICATIONSPACETOKEN          = "ApplicationSpaceToken";
        public const String FEATURE_PROJECTTOKEN                   = "ProjectToken";
        public const String FEATURE_PROJECTELEMENTTOKEN            = "ProjectElementToken";
        public const String FEATURE_WORKSPACETOKEN                 = "WorkspaceToken";
        public const String FEATURE_NAME                           = "Name";
        public const String FEATURE_UNITS                          = "Units";
        public const String FEATURE_COLUMNINFO                     = "ColumnInfo";
        public const String FEATURE_TREETYPE                       = "TreeType";
        /// <summary>
        /// These are values, not feature names, and are lowercase. Boolean.ToString() gives "True",
        /// so a case-sensitive string comparison against these would not match that text.
        /// </summary>
        public const String FEATURE_TRUE                           = "true";
        public const String FEATURE_FALSE                          = "false";       
        public const String FEATURE_CATALOGDISPNAME                = "CatalogName";
        public const String FEATURE_CODEFDISPNAME                  = "CostObjectName";
        public const String FEATURE_COINPUTDISPNAME                = "InputName";
        public const String FEATURE_CALCULATORDISPNAME             = "CalculatorName";
        public const String FEATURE_GRIDNAME                       = "GridName";
        public const String FEATURE_ATTRIBUTE                      = "Attribute";
        public const String FEATURE_FAMILYDISPNAME                 = "FamilyName";
        public const String FEATURE_FILENAME                       = "FileName";
        public const String FEATURE_TYPE                           = "Type";
        public const String FEATURE_INPUTVIEWNAME                  = "InputViewName";
        public const String FEATURE_COSTOBJECTDEFINITIONS          = "CostObjectDefinitions";
        public const String FEATURE_ADDSIMPLEVIEW                  = "AddSimpleView";
        #endregion

        #region XML KeyWords
        public const String XML_GRIDOPTIONS   = "GridOptions";
        public const String XML_FEATURES      = "Features";
        public const String XML_FEATURE       = "Feature";
        /// <summary>
        /// This holds the same value, "Name", as FEATURE_NAME. The two match by value even though
        /// they are declared under different headings.
        /// </summary>
        public const String XML_FEATURENAME   = "Name";
        public const String XML_FEATUREVALUE  = "Value";
        public const String XML_FEATURELIST   = "List";
      
        #endregion XML KeyWords
    }
}
