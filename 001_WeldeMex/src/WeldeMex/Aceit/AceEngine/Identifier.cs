/*
 * Describes a named token such as a column, row, function or user-defined function. It holds the
 * token's kind, an optional variable type, a description, argument text and a help number.
 * Instances are built either from native null-terminated strings or, for a new row, from a managed
 * name. Static helpers check which characters a token may contain and find an identifier by
 * case-insensitive name. They also publish the naming-rule text and the maximum length. Most
 * setters raise PropertyChanged with the property's name, and ToString returns the ID so lists
 * show the name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class Identifier : System.ComponentModel.INotifyPropertyChanged
    {
        [TypeConverter(typeof(WeldeMex.Aceit.Util.Wpf.EnumDescriptionTypeConverter))]
        public enum FunctionTypeEnum
        {
            [Description("ACE Specific")]
            AceSpecific = 0,
            Date = 1,
            [Description("Economic Analysis")]
            EconomicAnalysis = 2,
            Inflation = 3,
            Logic = 4,
            Math = 5,
            Matrix = 6,
            [Description("Operational Life")]
            OperationalLife = 7,
            [Description("RI$K")]
            Risk = 8,
            [Description("Time Period")]
            TimePeriod = 9
        }

        public enum IdentifierTypeEnum
        {
            Column = 0,
            Row = 1,
            NewRow = 2,
            Function = 3,
            ColumnValue = 4,
            UDF = 5,
            DataTable = 6,
            PredefinedValue = 7
        }

        [TypeConverter(typeof(WeldeMex.Aceit.Util.Wpf.EnumDescriptionTypeConverter))]
        public enum VariableTypeEnum
        {
            [Description("Undefined")]
            Undefined = 0,
            [Description("Cost")]
            Cost = 1,
            [Description("Phased Quantity")]
            PhasedQuantity = 2,
            [Description("Total Quantity")]
            TotalQuantity = 3,
            [Description("Date")]
            Date = 4,
            [Description("Duration")]
            Duration = 5,
            [Description("Technical")]
            Technical = 6,
            [Description("Factor")]
            Factor = 7,
            [Description("Choice")]
            Choice = 8,
            [Description("General")]
            General = 9
        }

        /// <summary>
        /// Characters with codes 0–127 are judged by the native IsIdentifierChar. The euro sign
        /// (8364) is always accepted, and every other non-ASCII character is rejected; for example
        /// 'é' (233) returns false.
        /// </summary>
        public static bool IsValidCharacter(Char character)
        {
            var charCode = Convert.ToInt32(character);
            if (charCode <= 127)
            {
                // The cast cannot overflow, because charCode is at most 127 here and fits the
                // signed byte range.
                return Module1.IsIdentifierChar((SByte)charCode); 
            }
            // €, for the euro symbol, has a normal unicode character code
            else if (character == 8364)
            {
                return true;
            }
            return false;
        }

        public static String NoSumPrefix = "%";
        public static String CommentPrefix = "-&";

        // Returns the first Identifier in 'identifiers' with Name-ID 'name', or null 
        // if no such Identifier was found.
        public static Identifier FindByName(IEnumerable<Identifier> identifiers, String name, bool excludeColumnValues)
        {
            // A null collection, or a null or empty name, returns null without iterating.
            if ((identifiers != null) && !String.IsNullOrEmpty(name))
            {
                foreach (var identifier in identifiers)
                {
                    // The comparison ignores case, so "cost" matches "COST". When
                    // excludeColumnValues is set, ColumnValue entries are skipped, so a later
                    // identifier with the same name but another type can be returned instead.
                    if (String.Compare(identifier.m_ID, name, true) == 0 &&
                        !(excludeColumnValues && (identifier.Type == IdentifierTypeEnum.ColumnValue)))
                    {
                        return identifier;
                    }
                }
            }
            return null;
        }

        public static String TokenRulesDescription
        {
            // Only descriptive text; the must-begin-with-a-letter rule is not tested by
            // IsValidCharacter, which checks one character at a time.
            get { return "must begin with a letter, and can contain only letters, numbers, or the following symbols: %$€_&"; }
        }

        public static int MaxTokenLength
        {
            get { return 100; }
        }

        public unsafe Identifier(IdentifierTypeEnum Type, SByte* ID, SByte* Desc, int HelpID)
        {
            m_Type      = Type;
            // new String(sbyte*) reads up to the terminating zero byte and decodes with the
            // system's default ANSI code page.
            m_ID        = new String(ID);
            m_Description  = new String(Desc);
            m_Arguments = String.Empty;
            m_VarType   = VariableTypeEnum.Undefined;
            m_HelpID    = HelpID;
        }

        public unsafe Identifier (IdentifierTypeEnum Type, SByte *ID, SByte *Desc)
        {
            m_Type = Type;
            m_ID = new String(ID);
            m_Description = new String(Desc);
            m_Arguments = String.Empty;
            m_VarType = VariableTypeEnum.Undefined;
            // Same as the constructor above, except that no help number is given and HelpID is set
            // to -1.
            m_HelpID = -1;
        }

        /// <summary>
        /// Builds a NewRow identifier from a managed name, with the description copied from the
        /// name and the variable type as given.
        /// </summary>
        public Identifier(String ID, VariableTypeEnum VarType)
        {
            m_Type = IdentifierTypeEnum.NewRow;
            m_VarType = VarType;

            m_ID = ID;
            m_Description = ID;
            m_Arguments = String.Empty;
            m_HelpID = -1;
        }

        public IdentifierTypeEnum Type
        {
            get
            {
                return m_Type;
            }
            set
            {
                m_Type = value;
                String info = "Type";
                raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        public VariableTypeEnum VariableType
        {
            get { return m_VarType; }
            // Unlike the other setters, this raises no PropertyChanged. Bound views do not refresh
            // unless OnPropertyChanged("VariableType") is called.
            set { m_VarType = value; }
        }
        
        public String ID
        {
            get
            {
                return m_ID;
            }
            set
            {
                m_ID = value;
                String info = "ID";
                raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        public String Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
                String info = "Description";
                raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        public String Arguments
        {
            get
            {
                return m_Arguments;
            }
            set
            {
                m_Arguments = value;
                String info = "Arguments";
                raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        public int HelpID
        {
            get { return m_HelpID; }
        }
        #region INotifyPropertyChanged Members

        public virtual event PropertyChangedEventHandler PropertyChanged;

        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            PropertyChangedEventHandler PropChanged;
            PropChanged = this.PropertyChanged;
            if (PropChanged != null)
                PropChanged(sender, args);
        }
        #endregion
        /// <summary>
        /// Lets outside code raise a change notification for any property name, with this instance
        /// as sender.
        /// </summary>
        public void OnPropertyChanged(String info)
        {
            this.raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
        }

        private IdentifierTypeEnum m_Type;
        private VariableTypeEnum m_VarType;

        private String m_ID;
        private String m_Description;
        private String m_Arguments;
        private int m_HelpID;

        public override string ToString()
        {
            return m_ID;
        }
    }
}
