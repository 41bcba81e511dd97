/*
 * Supplies helper data for the Brain: three fixed input definitions, cost objects built from
 * temporal inputs, and lists read from the planning engine or written into the code.
 * GetCOsWithTemporalInputs takes the temporal inputs from GetInputData and groups them by
 * cost-object type, adding a ".Unit" placeholder input for each visible input that has units. The
 * escalation, economic-year and selection-list readers each call eb.myTP, read only the first
 * returned ExcelData from row 3 up to the next-to-last row, and turn cell values into strings or
 * SelectionFilter objects. ShortNameListCalcInputOrder and GetCalcHeaders map a calculator name to
 * an ordered list of input names, the second one split into numbered parts.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        #region "Misc TP Helper Values"
        /// <summary>
        /// Builds a new InputDef that does not come from the input data, so each caller gets its
        /// own object it can change. It is visible, has display order -1, and every other flag is
        /// zero.
        /// </summary>
        private TruePlanningXLDomain.InputDef GetWorksheetSetInput()
        {
            // Setup the WorksheetSet input called 'Child'.
            TruePlanningXLDomain.InputDef inputDef = new TruePlanningXLDomain.InputDef();
            // All three synthetic inputs in this region share display order -1.
            inputDef.DisplayOrder = -1;
            inputDef.InternalName = "Worksheet Set";
            inputDef.IsGlobal = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInverted = 0;
            inputDef.IsSeperator = 0;
            inputDef.IsTemporal = 0;
            inputDef.IsVisible = 1;
            inputDef.IsYearly = 0;
            inputDef.Name = "Worksheet Set";
            inputDef.ParentId = Guid.Empty.ToString();
            // Here ShortName differs from Name and InternalName, while the Link and Include inputs
            // use the same text for all three.
            inputDef.ShortName = "WorksheetSetName";
            return inputDef;
        }

        /// <summary>
        /// Same shape as the worksheet-set input, but named "Link" in Name, InternalName and
        /// ShortName.
        /// </summary>
        private TruePlanningXLDomain.InputDef GetLinkInput()
        {
            // Setup the Link input.
            TruePlanningXLDomain.InputDef inputDef = new TruePlanningXLDomain.InputDef();
            inputDef.DisplayOrder = -1;
            inputDef.InternalName = "Link";
            inputDef.IsGlobal = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInverted = 0;
            inputDef.IsSeperator = 0;
            inputDef.IsTemporal = 0;
            inputDef.IsVisible = 1;
            inputDef.IsYearly = 0;
            inputDef.Name = "Link";
            inputDef.ParentId = Guid.Empty.ToString();
            inputDef.ShortName = "Link";
            return inputDef;
        }

        /// <summary>
        /// Same shape as the other two synthetic inputs, named "Include" throughout.
        /// </summary>
        private TruePlanningXLDomain.InputDef GetIncludeInput()
        {
            TruePlanningXLDomain.InputDef inputDef = new TruePlanningXLDomain.InputDef();
            inputDef.DisplayOrder = -1;
            inputDef.InternalName = "Include";
            inputDef.IsGlobal = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInput = 0;
            inputDef.IsRiskInverted = 0;
            inputDef.IsSeperator = 0;
            inputDef.IsTemporal = 0;
            inputDef.IsVisible = 1;
            inputDef.IsYearly = 0;
            inputDef.Name = "Include";
            inputDef.ParentId = Guid.Empty.ToString();
            inputDef.ShortName = "Include";
            return inputDef;
        }
        /// <summary>
        /// Groups temporal inputs into one CostObjectDef per COType and returns them sorted by
        /// name. For example, two temporal inputs A and B with COType "X", where B is visible, not
        /// a separator and has units, give one cost object "X" whose inputs are A, B and "B.Unit"
        /// in that order. Non-temporal inputs add nothing.
        /// </summary>
        private List<TruePlanningXLDomain.CostObjectDef> GetCOsWithTemporalInputs()
        {
            List<TruePlanningXLDomain.CostObjectDef> assList = new List<TruePlanningXLDomain.CostObjectDef>();

            // GetInputData is enumerated once, and inputs are handled in the order it yields them,
            // which sets the input order inside each cost object.
            foreach (var inp in GetInputData())
            {
                // Non-temporal inputs are skipped entirely, so they create neither a cost object
                // nor a unit placeholder.
                if (inp.IsTemporal == 1)
                {
                    TruePlanningXLDomain.CostObjectDef ass = null;
                    //We only want to include Assumptions that have Temporal Inputs
                    //all below code is about: if this assumption has temporal inputs, the add it to te list
                    var filterQuery = assList.Where(z => z.Name == inp.COType);
                    // Matching is an exact name comparison. New cost objects are only added in the
                    // else branch, so at most one exists per COType and First picks that one.
                    if (filterQuery.Count() > 0)
                    {
                        var a = filterQuery.First();
                        // Separator inputs are not added to an existing cost object, and ass stays
                        // null. The unit block below also requires a non-separator input, so it
                        // never runs with ass null.
                        if (a != null && inp.IsSeperator == 0)
                        {
                            a.AddInput(inp);
                            ass = a;
                        }
                    }
                    else
                    {
                        // FamilyName comes from the first temporal input seen for this COType.
                        // FamilyName on later inputs of the same type is ignored.
                        ass = new TruePlanningXLDomain.CostObjectDef() { Name = inp.COType, FamilyName = inp.FamilyName };
                        // The cost object is created and listed even when its first input is a
                        // separator, so a cost object can hold fewer inputs than the ones that
                        // named it.
                        if (inp.IsSeperator == 0)
                        {
                            ass.AddInput(inp);
                        }
                        // Adding to assList here is what lets later inputs with the same COType
                        // take the branch above.
                        assList.Add(ass);
                    }


                    //If any of the inputs has units, create new 'placeholder' inputs for these units - so that unit labels show up just to the right of the input.
                    //Note that we dont want these 'placeholder' inputs' to be considered when we're saving data, since 'placeholder' inputs will be ignored when it comes to saving data - so no WCS will be created for these 'placeholder' inputs.
                    //Also remember the WCS's stored in local engine, will be used to build the expected WCS's for the child element when transfering input data over
                    //ONE PROBLEM OF NOT CREATING THESE WCS's for the 'placeholder' inputs is that, when we perform ESCALATION TRANSLATION - this function will ignore/skip the placeholder inputs - leaving the existing/previous values in-tact.
                    if (inp.Units.Count() > 0 && inp.IsVisible == 1 && inp.IsSeperator == 0)
                    {
                        // Now, for each Input, create an InputDef that only contains the ParentID and string showing the selected option
                        string inpName = inp.Name + ".Unit";
                        // Both names get the ".Unit" suffix, so an input named "Weight" produces a
                        // placeholder named "Weight.Unit".
                        string inpInternalName = inp.InternalName + ".Unit";

                        // The placeholder is built from the source input through the InputDef(inp)
                        // constructor, and only its Name and InternalName are set afterwards.
                        TruePlanningXLDomain.InputDef inptDef = new TruePlanningXLDomain.InputDef(inp);
                        inptDef.Name = inpName;
                        inptDef.InternalName = inpInternalName;

                        // It is added right after its source input, so in the cost object's input
                        // order it follows that input directly.
                        ass.AddInput(inptDef);
                    }
                }
            }

            // Put list in alphabetical order
            assList = assList.OrderBy(z => z.Name).ToList();

            // OrderBy uses the default string comparer and is stable, so cost objects with equal
            // names keep their first-seen order.
            return assList;
        }
        /// <summary>
        /// Asks the engine for the "Name" and "CountryName" properties and returns two lists: the
        /// escalation names in first-seen order, then the country names sorted. Only the first
        /// ExcelData in the result is read. If the result is empty, First throws.
        /// </summary>
        private List<List<string>> GetGlobalEscalationsAndCountries()
        {
            //FIRST GET THE ESCALATION COUNTRY DATA
            List<string> PropertiesToGet = new List<string>() { "Name", "CountryName" };

            // Get my List of ExcelData objects
            List<TruePlanningXLDomain.ExcelData> exData = eb.myTP.GetGlobalEscalations(PropertiesToGet);

            // The loop below starts at row 3 and stops before RowCnt - 1, so with RowCnt = 6 only
            // rows 3 and 4 are read. Rows 0-2 and the last row are never looked at.
            List<string> strGEList = new List<string>();
            // Countries are collected separately from escalations, so a row can add to one list
            // and not the other.
            List<string> strCountriesList = new List<string>();

            // Start at the beginning of my input Data
            for (int rowCnt = 3; rowCnt < exData.First().RowCnt - 1; rowCnt++)
            {
                // Get the value for the first column
                object cellObj = exData.First().GetCell(rowCnt, 0);

                // Is it null
                if (cellObj != null && !strGEList.Contains(cellObj.ToString()))
                {
                    // Contains keeps each text only once. The first appearance decides its
                    // position, and later duplicates are dropped.
                    strGEList.Add(cellObj.ToString()); // Add it to our values
                }

                // Column 1 is read whether or not column 0 was null or a duplicate.
                cellObj = exData.First().GetCell(rowCnt, 1);

                // Is it null
                if (cellObj != null && !strCountriesList.Contains(cellObj.ToString()))
                {
                    // Unlike the escalation list, this list is sorted after the loop, so its
                    // insertion order does not matter.
                    strCountriesList.Add(cellObj.ToString()); // Add it to our values
                }
            }

            //Sort the countries
            strCountriesList.Sort();

            // Callers must index by position: element 0 holds the escalation names and element 1
            // holds the country names.
            List<List<string>> returnStuff = new List<List<string>>() { strGEList, strCountriesList };

            return returnStuff;
        }

        /// <summary>
        /// Reads distinct "EconomicYear" values from the global CV factors, adds one year past the
        /// largest, and returns them newest first. With "2019", "2020" and "2021" in the data, the
        /// result is "2022", "2021", "2020", "2019".
        /// </summary>
        private List<string> GetPPPYears()
        {
            //FIRST GET THE ECONOMIC YEAR DATA
            List<string> PropertiesToGet = new List<string>() { "EconomicYear" };

            // Get my List of ExcelData objects
            List<TruePlanningXLDomain.ExcelData> exData = eb.myTP.GetGlobalCVFactors(PropertiesToGet);

            // Filled from column 0 of the first ExcelData, using the same row range as the
            // escalation reader (row 3 up to RowCnt - 2).
            List<string> strEconYearList = new List<string>();

            // Start at the beginning of my input Data
            for (int rowCnt = 3; rowCnt < exData.First().RowCnt - 1; rowCnt++)
            {
                // Get the value for the first column
                object cellObj = exData.First().GetCell(rowCnt, 0);

                // Is it null
                if (cellObj != null && !strEconYearList.Contains(cellObj.ToString()))
                {
                    // Duplicates are dropped, so a year that appears on many rows is listed once.
                    strEconYearList.Add(cellObj.ToString()); // Add it to our values
                }
            }

            // Every collected value must parse as an int, or int.Parse throws FormatException. At
            // least one row must be collected, or Max throws InvalidOperationException on the
            // empty sequence.
            int nextYear = strEconYearList.Select(v => int.Parse(v)).Max() + 1;

            // The extra year is added even though no row holds it, so the list is always one
            // longer than the distinct years read.
            strEconYearList.Add(nextYear.ToString());

            // The sort is on the strings, not the numbers. It gives numeric order only while all
            // years have the same number of digits.
            return strEconYearList.OrderByDescending(x => x).ToList();
        }

        /// <summary>
        /// Turns each data row of the engine's selection lists into a SelectionFilter. No
        /// properties are requested, because the empty PropertiesToGet list is passed as is. Every
        /// row in the range yields exactly one filter, even if all its cells are null.
        /// </summary>
        private List<TruePlanningXLDomain.SelectionFilter> GetSelectionLists()
        {
            // List of properties to get
            List<string> PropertiesToGet = new List<string>();

            // Get my List of ExcelData objects
            List<TruePlanningXLDomain.ExcelData> exData = eb.myTP.GetSelectionLists(PropertiesToGet);

            // Filters are added in row order, and nothing is removed or merged, so duplicate rows
            // give duplicate filters.
            List<TruePlanningXLDomain.SelectionFilter> returnList = new List<TruePlanningXLDomain.SelectionFilter>();

            // Start at the beginning of my input Data
            for (int rowCnt = 3; rowCnt < exData.First().RowCnt - 1; rowCnt++)
            {
                // Get the value for the first column - which is COName
                object cellCOName = exData.First().GetCell(rowCnt, 0);

                // Get the value for the second column - which is InputName
                object cellInputName = exData.First().GetCell(rowCnt, 1);

                // Get the ID
                object cellID = exData.First().GetCell(rowCnt, 2);

                // Get the ListID
                object cellListID = exData.First().GetCell(rowCnt, 3);

                // Get the DispName
                object cellDispName = exData.First().GetCell(rowCnt, 4);

                // Get the ShortName
                object cellShortName = exData.First().GetCell(rowCnt, 5);

                // Get the SelectionValue
                object cellSelectValue = exData.First().GetCell(rowCnt, 6);

                // Get the ItemType
                object cellItemValue = exData.First().GetCell(rowCnt, 7);

                // How do I know what the type is
                TruePlanningXLDomain.SelectionFilter.SelectionType myType = TruePlanningXLDomain.SelectionFilter.SelectionType.SelectionOverline;
                // A missing item-type cell leaves the type at SelectionOverline.
                if (cellItemValue != null)
                {
                    // Only the exact text "0" maps to SelectionOverline. Any other non-null value,
                    // such as "1" or "2", becomes SelectionItem.
                    myType = cellItemValue.ToString() == "0" ? TruePlanningXLDomain.SelectionFilter.SelectionType.SelectionOverline : TruePlanningXLDomain.SelectionFilter.SelectionType.SelectionItem;
                }

                // Is it null
                TruePlanningXLDomain.SelectionFilter oneFilter = new TruePlanningXLDomain.SelectionFilter
                {
                    COName = cellCOName != null ? cellCOName.ToString() : "",
                    InputName = cellInputName != null ? cellInputName.ToString() : "",
                    DISelectionId = cellID == null ? Guid.Empty : new Guid(cellID.ToString()),
                    SelectionListId = cellListID == null ? Guid.Empty : new Guid(cellListID.ToString()),
                    DispName = cellDispName != null ? cellDispName.ToString() : "",
                    ShortName = cellShortName != null ? cellShortName.ToString() : "",
                    SelectionValue = cellSelectValue != null ? cellSelectValue.ToString() : "",
                    ItemType = myType
                };

                // Null text cells become empty strings and null ID cells become Guid.Empty. A
                // non-null ID cell that is not GUID text makes the Guid constructor throw
                // FormatException and stops the whole read.
                returnList.Add(oneFilter); // Add it to our values
            }

            // The row range is the same as in the other readers: row 3 up to RowCnt - 2 of the
            // first ExcelData.
            return returnList;
        }

        /// <summary>
        /// Returns the full ordered list of input names for a calculator name. The match is exact
        /// and case-sensitive, and an unknown name returns an empty list. GetCalcHeaders splits
        /// most of these same names into numbered parts.
        /// </summary>
        private List<string> ShortNameListCalcInputOrder(string calcName)
        {
            List<string> myList = new List<string>();

            // This check stands alone, before the else-if chain. No later name equals
            // "Conceptual", though, so at most one branch ever sets the list.
            if (calcName == "Conceptual")
            {
                myList = new List<string>() {
                    "Construction",
                        "Function",
                        "Weight Range",
                        "Primary Material",
                        "Operating Specification",
                        "Number of Parts",
                        "Machinability Index",
                        "Calibration Factor",
                        "Calibration Manufacturing Complexity"
                };
            }

            // In this order "Structural Technology Detail" comes last, while GetCalcHeaders groups
            // it with the first part.
            if (calcName == "PRICE Calibrated Values")
            {
                myList = new List<string>() {
                    "Operating Specification" ,
                    "Structural Technology Type" ,
                    "Graphite Composites" ,                        
                    "Other Mechanical Assemblies" ,
                    "Ship Structures" ,
                    "Structural Technology Detail"                        
                };
            }
            else if (calcName == "Legacy - PRICE Calibrated Values")
            {
                myList = new List<string>() {
                    "Operating Specification" ,
                    "Equipment Type",
                    "Equipment Subtype",
                    "Technology" ,                   
                };
            }
            else if (calcName == "PCB (Printed Circuit Board)")
            {
                myList = new List<string>() {
                    "Operating Specification" ,
                    "Plated Thru-holes?",
                    "Total Number of Layers" 
                };
            }
            else if (calcName == "Legacy - Calculator")
            {
                myList = new List<string>() {                           
                    "Analog Audio - Discretes", "Analog Audio - Small Scale Integrated Circuits", "Analog Audio - Medium Scale Integrated Circuits", "Analog Audio - Large Scale Integrated Circuits", "Analog Audio - Very Large Scale Integrated Circuits",
"Analog RF/Video - Discretes", "Analog RF/Video - Small Scale Integrated Circuits", "Analog RF/Video - Medium Scale Integrated Circuits", "Analog RF/Video - Large Scale Integrated Circuits",
"Digital - Discretes", "Digital - Small Scale Integrated Circuits", "Digital - Medium Scale Integrated Circuits", "Digital - Large Scale Integrated Circuits", "Digital - Very Large Scale Integrated Circuits", "Digital - Very High Speed Integrated Circuits-Gate Array", "Digital - Very High Speed Integrated Circuits-Memory",
"Display - Discretes", "Display - Small Scale Integrated Circuits", "Display - Medium Scale Integrated Circuits", "Display - Large Scale Integrated Circuits", "Display - Very Large Scale Integrated Circuits", "Display - Very High Speed Integrated Circuits-Gate Array", "Display - Very High Speed Integrated Circuits-Memory",
"Display no CRT - Discretes", "Display no CRT - Small Scale Integrated Circuits", "Display no CRT - Medium Scale Integrated Circuits", "Display no CRT - Large Scale Integrated Circuits", "Display no CRT - Very Large Scale Integrated Circuits", "Display no CRT - Very High Speed Integrated Circuits-Gate Array", "Display no CRT - Very High Speed Integrated Circuits-Memory",
"Transmitter - Discretes", "Transmitter - Small Scale Integrated Circuits", "Transmitter - Medium Scale Integrated Circuits", "Transmitter - Large Scale Integrated Circuits", "Transmitter - Very Large Scale Integrated Circuits",
"Power Supply/VLSI Memory - Discretes", "Power Supply/VLSI Memory - Small Scale Integrated Circuits", "Power Supply/VLSI Memory - Medium Scale Integrated Circuits", "Power Supply/VLSI Memory - Large Scale Integrated Circuits", "Power Supply/VLSI Memory - Very Large Scale Integrated Circuits", 
"Operating Specification" ,
"Quality Adjustment",
"Percentage of Surface Mounted Devices that populate the board",
"Density Adjustment",
"Calibration Factor",
"Calibrated Manufacturing Complexity for Electronics"
                };
            }

            else if (calcName == "Operating_Specification")
            {
                // "Operating_Specification" with an underscore and "Operating Specification" with
                // a space are separate keys with different lists. The underscore version lacks
                // "Platform Type", "Software Platform" and "Software Classification".
                myList = new List<string>() {                           
                     "Mode" ,           
"Hardware Platform",
"Reliability",
 "Portability",
 "Security",
"Documentation",
"Testing",
"Standard",
"Design Assurance Level (DAL)"
                };
            }

            else if (calcName == "Operating Specification")
            {
                myList = new List<string>() {                           
                     "Mode" ,
                 "Platform Type",
"Hardware Platform",
 "Software Platform",
"Reliability",
 "Portability",
 "Security",
"Documentation",
"Testing",
"Standard",
"Design Assurance Level (DAL)",
"Software Classification"
                };
            }
            else if (calcName == "EquipCalc")
            {
                myList = new List<string>() {                           
"Operating Environment",  
"Function",
 "Equipment Type",
 "Total Weight",
"Heritage Structure" 
                };
            }
            else if (calcName == "Space Component")
            {
                myList = new List<string>() {                           
"Subsystem Type",
"Component Type",
 "All Component Types",
"Platform",
 "Parts Class",
 "Component Inputs",
 "Unit Mass",
 "Number of Flight Units",
 "Number of Spares",               
                 "Number of Prototypes",             
                  "Heritage Structure",
                  "Heritage Electronics",
                  "Advanced Technology Development",
                  "Software Heritage",       
                  "Chemistry",               
"Material",
"Type",
"Frequency Band",
"Antenna"
                };
            }
            else if (calcName == "Composite Manufacturing")
            {
                myList = new List<string>() {                           
"Material Type",
"Material",
 "Manufacturing/Fabrication Process",
 "Part Geometric Complexity",
 "Operating Specification",
 "Weight Range",
                 "Number of Layers"             
                };
            }

            // The caller gets a new list on every call, because each branch builds a fresh one.
            return myList;
        }

        /// <summary>
        /// Returns the input names for one numbered part of a calculator. Parts start at 1, and a
        /// part with no branch, or an unknown calculator, returns an empty list. For "Space
        /// Component", parts 1, 2 and 3 hold 2, 1 and 15 names, which together make the 18 names of
        /// ShortNameListCalcInputOrder.
        /// </summary>
        private List<string> GetCalcHeaders(string calcName, int part)
        {
            List<string> myList = new List<string>();

            // For "Conceptual", only part 1 is defined, and it holds just the first four of the
            // nine names in ShortNameListCalcInputOrder.
            if (calcName == "Conceptual")
            {
                if (part == 1)
                {
                    myList = new List<string>() {
                        "Construction",
                        "Function",
                        "Weight Range",
                        "Primary Material"
                        
                };
                }
            }

            // Part 1 takes the operating specification and the two structural names. Part 2 takes
            // the three material and assembly names.
            if (calcName == "PRICE Calibrated Values")
            {
                if (part == 1)
                {
                    myList = new List<string>() {
                    "Operating Specification" ,
                        "Structural Technology Type" ,
                        "Structural Technology Detail"
                     
                };
                }
                else if (part == 2)
                {
                    myList = new List<string>() {
                         "Graphite Composites" ,                        
                        "Other Mechanical Assemblies" ,
                        "Ship Structures" 
                    };
                }
            }
            else if (calcName == "Legacy - PRICE Calibrated Values")
            {
                // Splits this calculator into part 1 with three names and part 2 with only
                // "Technology".
                if (part == 1)
                {
                    myList = new List<string>() {
                    "Operating Specification" ,
                    "Equipment Type",
                    "Equipment Subtype"
                    
                };
                }
                else if (part == 2)
                {
                    myList = new List<string>() {
                    "Technology" ,                   
                };
                }
            }
            else if (calcName == "PCB (Printed Circuit Board)")
            {
                // All three PCB names sit in part 1, and no part 2 exists.
                if (part == 1)
                {
                    myList = new List<string>() {
                    "Operating Specification" ,
                    "Plated Thru-holes?",
                    "Total Number of Layers" 
                    
                };
                }
                
            }
            else if (calcName == "Legacy - Calculator")
            {
                if (part == 1)
                {
                    // The whole legacy calculator list is a single part, identical in content and
                    // order to its ShortNameListCalcInputOrder entry.
                    myList = new List<string>() {                           
                    "Analog Audio - Discretes", "Analog Audio - Small Scale Integrated Circuits", "Analog Audio - Medium Scale Integrated Circuits", "Analog Audio - Large Scale Integrated Circuits", "Analog Audio - Very Large Scale Integrated Circuits",
"Analog RF/Video - Discretes", "Analog RF/Video - Small Scale Integrated Circuits", "Analog RF/Video - Medium Scale Integrated Circuits", "Analog RF/Video - Large Scale Integrated Circuits",
"Digital - Discretes", "Digital - Small Scale Integrated Circuits", "Digital - Medium Scale Integrated Circuits", "Digital - Large Scale Integrated Circuits", "Digital - Very Large Scale Integrated Circuits", "Digital - Very High Speed Integrated Circuits-Gate Array", "Digital - Very High Speed Integrated Circuits-Memory",
"Display - Discretes", "Display - Small Scale Integrated Circuits", "Display - Medium Scale Integrated Circuits", "Display - Large Scale Integrated Circuits", "Display - Very Large Scale Integrated Circuits", "Display - Very High Speed Integrated Circuits-Gate Array", "Display - Very High Speed Integrated Circuits-Memory",
"Display no CRT - Discretes", "Display no CRT - Small Scale Integrated Circuits", "Display no CRT - Medium Scale Integrated Circuits", "Display no CRT - Large Scale Integrated Circuits", "Display no CRT - Very Large Scale Integrated Circuits", "Display no CRT - Very High Speed Integrated Circuits-Gate Array", "Display no CRT - Very High Speed Integrated Circuits-Memory",
"Transmitter - Discretes", "Transmitter - Small Scale Integrated Circuits", "Transmitter - Medium Scale Integrated Circuits", "Transmitter - Large Scale Integrated Circuits", "Transmitter - Very Large Scale Integrated Circuits",
"Power Supply/VLSI Memory - Discretes", "Power Supply/VLSI Memory - Small Scale Integrated Circuits", "Power Supply/VLSI Memory - Medium Scale Integrated Circuits", "Power Supply/VLSI Memory - Large Scale Integrated Circuits", "Power Supply/VLSI Memory - Very Large Scale Integrated Circuits", 
"Operating Specification" ,
"Quality Adjustment",
"Percentage of Surface Mounted Devices that populate the board",
"Density Adjustment",
"Calibration Factor",
"Calibrated Manufacturing Complexity for Electronics"
                };
                }

            }

            else if (calcName == "Operating_Specification")
            {
                // Part 1 is only "Mode", and part 2 holds the remaining eight names in the same
                // order as the full list.
                if (part == 1)
                {
                    myList = new List<string>() {                           
                     "Mode" 
                };
                }
                else if (part == 2)
                {
                    myList = new List<string>() {
"Hardware Platform",
 "Reliability",
 "Portability",
 "Security",
"Documentation",
"Testing",
"Standard",
"Design Assurance Level (DAL)"
                };
                }


            }
            else if (calcName == "Operating Specification")
            {
                // Three separate if statements rather than else-if. Only one can match a given
                // part value, so the result is the same.
                if (part == 1)
                {
                    myList = new List<string>() {                           
                     "Mode" 
                };

                }
                // Part 2 holds only "Platform Type", which splits "Mode" off from the hardware and
                // software names in part 3.
                if (part == 2)
                {
                    myList = new List<string>() {
                        "Platform Type"
                };
                }

                if (part == 3)
                {
                    myList = new List<string>() {
"Hardware Platform",
 "Software Platform",
 "Reliability",
 "Portability",
 "Security",
"Documentation",
"Testing",
"Standard",
"Design Assurance Level (DAL)",
"Software Classification"
                };
                }


            }
            else if (calcName == "EquipCalc")
            {
                // Part 1 holds the first four names of the full list, and part 2 holds only the
                // last one, "Heritage Structure".
                if (part == 1)
                {
                    myList = new List<string>() {                           
"Operating Environment",  
"Function",
 "Equipment Type",
 "Total Weight" 
                };
                }
                else if (part == 2)
                {
                    myList = new List<string>() {                           
"Heritage Structure" 
                };
                }

            }
            else if (calcName == "Space Component")
            {
                // Like "Operating Specification", the parts here are tested with independent if
                // statements.
                if (part == 1)
                {
                    myList = new List<string>() {
"Subsystem Type",
"Component Type"
                };
                }
                if (part == 2)
                {
                    myList = new List<string>() {
 "All Component Types"
                };
                }
                if (part == 3)
                {
                    myList = new List<string>() {

"Platform",
 "Parts Class",
 "Component Inputs",
 "Unit Mass",
 "Number of Flight Units",
 "Number of Spares",               
                 "Number of Prototypes",             
                  "Heritage Structure",
                  "Heritage Electronics",
                  "Advanced Technology Development",
                  "Software Heritage",       
                  "Chemistry",               
"Material",
"Type",
"Frequency Band",
"Antenna"
                };

                }
            }
            else if (calcName == "Composite Manufacturing")
            {
                // Part 1 holds six of the seven Composite Manufacturing names. "Number of Layers"
                // appears in the full list but in no part.
                if (part == 1)
                {
                    myList = new List<string>() {                           
"Material Type",
"Material",
 "Manufacturing/Fabrication Process",
 "Part Geometric Complexity",
 "Operating Specification",
 "Weight Range"      
                };
                }
            }

            // Like the order list, this returns a newly built list, or an empty one when nothing
            // matched.
            return myList;
        }


        #endregion

    }
}
