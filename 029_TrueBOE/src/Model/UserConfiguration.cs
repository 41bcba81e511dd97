/*
 * User settings that Json.NET stores under PascalCase keys: general options, the selected mapping
 * name and two lists of CER selections grouped by mapping name. Setting SelectMappingName has side
 * effects. It rebuilds the shared Global.FirstLevels list as None plus either PBS (empty name) or
 * WBS (any other name), and it updates Options.HasMapping. For this reason Options must exist
 * before the setter runs. HasMapping, IsGroupByPBS and IsGroupByWBS read the stored name together
 * with Options.FirstLevel.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace TrueBOE.Model
{
    public class UserConfiguration
    {
        [JsonProperty("Options")]
        public Options Options { get; set; }

        /// <summary>
        /// When Json.NET reads the "SelectedMappingName" key, it writes this private field
        /// directly, so that path skips the setter's updates to Global.FirstLevels and Options.
        /// </summary>
        [JsonProperty("SelectedMappingName")]
        private string _selectMappingName;

        [JsonProperty("WBSCERSelectionForCostObjects")]
        public List<WbsCERSelectionForCostObject> WBSCERSelectionForCostObjects { get; set; }

        [JsonProperty("CERSelectionsForCostObjectTypes")]
        public List<CERSelectionsForCostObjectType> CERSelectionsForCostObjectTypes { get; set; }

        public string SelectMappingName
        {
            get
            {
                return _selectMappingName;
            }
            // Only string.Empty takes the PBS branch; any other value, including null, takes the
            // WBS branch.
            set
            {
                _selectMappingName = value;

                Global.FirstLevels.Clear();
                Global.FirstLevels.Add(NameDefinition.None);

                if (value == string.Empty)
                {
                    Global.FirstLevels.Add(NameDefinition.PBS);
                    // Clearing the mapping also turns off UserDefinedTask; the WBS branch leaves
                    // UserDefinedTask as it is.
                    Options.UserDefinedTask = false;
                    Options.HasMapping = false;
                }
                else
                {
                    Global.FirstLevels.Add(NameDefinition.WBS);
                    Options.HasMapping = true;
                }
            }
        }

        /// <summary>
        /// Options is created first because the SelectMappingName setter below dereferences it.
        /// </summary>
        public UserConfiguration()
        {
            Options = new Options();

            SelectMappingName = string.Empty;
            WBSCERSelectionForCostObjects = new List<WbsCERSelectionForCostObject>();
            CERSelectionsForCostObjectTypes = new List<CERSelectionsForCostObjectType>();
        }

        /// <summary>
        /// The setter runs before Options.Clear, so whatever Options.Clear does takes effect after
        /// HasMapping and UserDefinedTask have been set. The lists are emptied in place, not
        /// replaced.
        /// </summary>
        public void Clear()
        {
            SelectMappingName = string.Empty;
            Options.Clear();
            WBSCERSelectionForCostObjects.Clear();
            CERSelectionsForCostObjectTypes.Clear();
        }

        /// <summary>
        /// Reads the field rather than Options.HasMapping, so a null or empty name counts as no
        /// mapping.
        /// </summary>
        public bool HasMapping()
        {
            if (string.IsNullOrEmpty(_selectMappingName))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// At most one of IsGroupByPBS and IsGroupByWBS is true; both are false when
        /// Options.FirstLevel is false.
        /// </summary>
        public bool IsGroupByPBS()
        {
            if ((!HasMapping()) && (Options.FirstLevel == true))
            {
                return true;
            }

            return false;
        }

        public bool IsGroupByWBS()
        {
            if ((HasMapping()) && (Options.FirstLevel == true))
            {
                return true;
            }

            return false;
        }
    }

    public class CERSelectionsForCostObjectType
    {
        [JsonProperty("MappingName")]
        public string MappingName { get; set; }

        [JsonProperty("CERSelectionForCostObjectTypes")]
        public List<CERSelectionForCostObjectType> CERSelectionForCostObjectTypes { get; set; }

        public CERSelectionsForCostObjectType()
        {
            MappingName = string.Empty;
            CERSelectionForCostObjectTypes = new List<CERSelectionForCostObjectType>();
        }
    }

    public class WbsCERSelectionForCostObject
    {
        [JsonProperty("MappingName")]
        public string MappingName { get; set; }

        [JsonProperty("CERSelectionForCostObjects")]
        public List<CERSelectionForCostObject> CERSelectionForCostObjects { get; set; }

        public WbsCERSelectionForCostObject()
        {
            MappingName = string.Empty;
            CERSelectionForCostObjects = new List<CERSelectionForCostObject>();
        }
    }
}
