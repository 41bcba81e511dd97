/*
 * Declares the managed side of a COM automation object model that the rest of the program calls
 * into. IApplication is the entry point, and its Login, OpenProject and NewGridOptions calls and
 * its Connections, CostObjectDefinitions and ActivityTypes properties hand back further interface
 * objects. From a cost object, callers walk to its inputs, activities and definitions. Collections
 * support foreach and offer lookups by id, name, index or enum code. The two enums carry the
 * integer codes the COM side uses for activity kinds and input data types. No member has a body:
 * every call crosses into the COM server, which does the work and holds the state.
 */
using System;
namespace TruePlanningApi_16_4 {
    /// <summary>
    /// Every interface here is an interop type of the suite's one TruePlanningApi_16_4 assembly.
    /// ComImport lets the runtime match it by guid against the application's own type library, so
    /// each guid must stay exactly as given.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("C301766F-A153-4C67-9096-A2D580EECE1B")]
    public interface Activity {
        /// <summary>
        /// The DispId on the property and on each accessor is the number an IDispatch caller uses
        /// for this member. The getter and setter share it, as a COM property get and put pair
        /// share one DISPID.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string Name {
            // Strings cross as BSTR. The marshaler converts the COM-allocated string into a .NET
            // string and frees the BSTR, and a null BSTR comes back as a null string.
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            // The In-only setter copies the managed string into a new BSTR for the length of the
            // call. Nothing on the managed side checks the value first, so any rule about empty or
            // duplicate names is enforced only by the server.
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Id has only a getter, so managed code can read an activity's identifier but never assign
        /// it through this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string Id {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// DateTime crosses as the COM DATE type, a double counting days from the OLE Automation
        /// epoch with the time of day in its fraction. A returned 0.5 becomes noon on that epoch
        /// day.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        System.DateTime CalculatedStartDate {
            [System.Runtime.InteropServices.DispIdAttribute(12)]
            get;
        }
        
        /// <summary>
        /// Read-only double. The marshaler passes it through unchanged, so any unit it is expressed
        /// in comes from the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        double LaborRequirement {
            [System.Runtime.InteropServices.DispIdAttribute(14)]
            get;
        }
        
        /// <summary>
        /// Currency is the COM CURRENCY type, a 64-bit integer scaled by 10,000. A raw value of
        /// 1234567 arrives as decimal 123.4567, so at most four decimal places ever reach the
        /// caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        decimal EstimatedCost {
            [System.Runtime.InteropServices.DispIdAttribute(15)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Currency)]
            get;
        }
        
        /// <summary>
        /// Interface marshaling wraps the returned pointer in a runtime callable wrapper typed as
        /// Resources. A null pointer yields null rather than an empty collection, so check before
        /// enumerating.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        Resources Resources {
            [System.Runtime.InteropServices.DispIdAttribute(16)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Each read is a separate COM call that returns the definition wrapper. Hold it in a local
        /// when several of its properties are needed.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        ActivityDefinition Definition {
            [System.Runtime.InteropServices.DispIdAttribute(17)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    /// Read-only descriptor reached through Activity.Definition, pairing Name and InternalName with
    /// the ActivityTypeEnum code of the activity.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("E5D11197-1106-4B85-8623-F1FF2CB006F0")]
    public interface ActivityDefinition {
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string InternalName {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// The value crosses as a 32-bit integer and is cast to ActivityTypeEnum without any check.
        /// A code such as 3 has no named member, yet it still arrives without error and prints as
        /// "3".
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        ActivityTypeEnum ActivityType {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            get;
        }
    }

    /// <summary>
    /// Returned by ActivityTypes.ItemById. It exposes only the InternalName of one activity kind.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("79B8552E-EE0B-4AAB-A383-1FB75BEC0C43")]
    public interface ActivityType {
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string InternalName {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }

    /// <summary>
    /// The enum mirrors the type library's enum by its full name and values. Renaming the enum or
    /// its namespace breaks that match.
    /// </summary>
    public enum ActivityTypeEnum {
        /// <summary>
        /// These numbers, not the names, are what cross to COM.
        /// ItemById(ActivityTypeEnum.Production) sends 2, so renumbering a member changes which
        /// item the server returns.
        /// </summary>
        Development = 0,
        OperationAndSupport = 1,
        Production = 2,
    }

    /// <summary>
    /// DefaultMember marks "Item" as the default member that reflection and late-bound callers
    /// report for this collection.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("875166A3-FBE3-4F08-9F24-0B47A7F0D860")]
    [System.Reflection.DefaultMemberAttribute("Item")]
    public interface ActivityTypes : System.Collections.IEnumerable {
        /// <summary>
        /// The enum argument goes in as its integer value. An unnamed code is not caught on the
        /// managed side, and any failure HRESULT the server returns surfaces as a managed
        /// exception, usually COMException.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ActivityType ItemById([System.Runtime.InteropServices.InAttribute()] ActivityTypeEnum Id);
    }
    
    /// <summary>
    /// Describes one stored connection by Name, DataServer and DataBase, all read-only from managed
    /// code.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("A5E8866A-12DE-4459-8D06-0726EA21B5F9")]
    public interface Connection {
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string DataServer {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        string DataBase {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Declared as a method rather than a property, so it is called with parentheses. A failure
        /// HRESULT raises an exception instead of returning null.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string _GetConnectionString();
    }
    
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("13098F9A-3CCE-40A9-9F27-DFCD88C1B550")]
    public interface Connections : System.Collections.IEnumerable {
        /// <summary>
        /// The name goes in as a BSTR. Whether matching ignores case, and what happens for an
        /// unknown name, is decided by the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Connection ItemByName(
                    [System.Runtime.InteropServices.InAttribute()]
                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// DispId 0 is DISPID_VALUE, the COM default member, so late-bound callers reach this
        /// indexer without naming it; in C# it reads as connections[i]. The valid index range is
        /// set by the server and not checked here.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        Connection this[[System.Runtime.InteropServices.InAttribute()] int Index] {
            [System.Runtime.InteropServices.DispIdAttribute(0)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Count pairs with the indexer for a counted loop. Each read is a separate COM call, so
        /// read it once into a local before looping.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-531)]
        int Count {
            [System.Runtime.InteropServices.DispIdAttribute(-531)]
            get;
        }
    }

    /// <summary>
    /// A cost object carries an editable Name and Note, read-only EstimatedCost, LaborRequirement,
    /// Level and Id, and links to its Inputs, Metrics, Activities and Definition.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("36E6CEF4-2D13-43B0-BCD7-EBC174017E9B")]
    public interface CostObject {
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string Note {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// Uses the same CURRENCY scaling as Activity.EstimatedCost, so results carry four decimal
        /// places at most.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        decimal EstimatedCost {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Currency)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        double LaborRequirement {
            [System.Runtime.InteropServices.DispIdAttribute(6)]
            get;
        }
        
        /// <summary>
        /// Plain 32-bit integer read straight through; its base and range are defined by the
        /// server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        int Level {
            [System.Runtime.InteropServices.DispIdAttribute(7)]
            get;
        }
        
        /// <summary>
        /// Inputs, Metrics and Activities each make a COM call per read. Keep the returned
        /// collection in a local when iterating, rather than re-reading the property inside a loop.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        Inputs Inputs {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        Metrics Metrics {
            [System.Runtime.InteropServices.DispIdAttribute(11)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        Activities Activities {
            [System.Runtime.InteropServices.DispIdAttribute(12)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Unlike Name and Note, Id has no setter.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        string Id {
            [System.Runtime.InteropServices.DispIdAttribute(13)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Returns the CostObjectDefinition wrapper; a null pointer from the server comes back as
        /// null.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        CostObjectDefinition Definition {
            [System.Runtime.InteropServices.DispIdAttribute(18)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("06840076-D684-4BB7-9439-A46979651CCA")]
    public partial interface CostObjectDefinition {
        /// <summary>
        /// Name and InternalName are both read-only BSTR values, converted to strings on each read.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string InternalName {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Returned as a VARIANT and converted to an object according to its variant type, so
        /// callers must test the runtime type before use. This declaration does not fix what format
        /// the icon data takes.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        object SmallIcon {
            [System.Runtime.InteropServices.DispIdAttribute(13)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
        }
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("4BC4C09C-13C8-43D9-A15A-3972D6DDAE9E")]
    [System.Reflection.DefaultMemberAttribute("Item")]
    public interface CostObjectDefinitions : System.Collections.IEnumerable {
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler wraps the COM IEnumVARIANT in a
        /// managed IEnumerator, and new hides IEnumerable.GetEnumerator, so foreach binds to this
        /// declaration. Items come back as object, and a foreach typed as CostObjectDefinition
        /// casts each one, throwing InvalidCastException for any element that does not support that
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler,
            MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("54B5772B-3BD9-4EBE-8318-096150EB1273")]
    public partial interface CostObjects : System.Collections.IEnumerable {
        /// <summary>
        /// Same enumerator marshaling as CostObjectDefinitions. The MarshalType string names the
        /// CustomMarshalers assembly by strong name, so that assembly must resolve at run time or
        /// the enumeration call throws.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler,
            MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// The string Id goes in as a BSTR. What an unknown or empty id returns is decided by the
        /// server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        CostObject ItemById(
                    [System.Runtime.InteropServices.InAttribute()]
                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Id);
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("6C7A5066-0E5C-450F-A9E9-DA77E385A5C6")]
    public partial interface Country {
        /// <summary>
        /// Read-only BSTR exposing the symbol the server holds for this country's currency.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string CurrencySymbol {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }
    /// <summary>
    /// Like ActivityTypeEnum, this enum is matched to the type library by full name, so the
    /// namespace and name have to stay as written.
    /// </summary>
    public enum DataTypes {
        /// <summary>
        /// Each number is what InputDefinition.DataType can return. A code above 43, for example
        /// 44, still converts without error and prints as "44", so a switch over this enum needs a
        /// default branch.
        /// </summary>
        Text = 0,
        Long = 1,
        Number = 2,
        Date = 3,
        Weight = 4,
        Volume = 5,
        Percentage = 6,
        Boolean = 7,
        Duration = 8,
        Currency = 9,
        SoftwareSize = 10,
        CurrencyRate = 11,
        TimeWorked = 12,
        Availability = 13,
        Density = 14,
        CurrencyPerUnitWeight = 15,
        Length = 16,
        Lag = 17,
        Area = 18,
        CurrencyPerArea = 19,
        CurrencyPerSoftwareSize = 20,
        HoursPerSoftwareSize = 21,
        DefectsPerSoftwareSize = 22,
        Work = 23,
        Hours = 24,
        Defects = 25,
        FulltimeEquivalent = 26,
        Hourly = 27,
        Weekly = 28,
        Monthly = 29,
        CurrencyPerLength = 30,
        MilestoneInputDate = 31,
        MilestoneOutputDate = 32,
        Year = 33,
        Time = 34,
        Velocity = 35,
        HorsePower = 36,
        SelectionItem = 37,
        Equation = 38,
        CurrencyPerUnitVolume = 39,
        DigitalStorage = 40,
        CurrencyPerDigitalStorage = 41,
        CalendarTime = 42,
        FireRate = 43,
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("3F5E72C6-12C2-47FE-ACD1-1C7179A3AB15")]
    public partial interface IApplication {
        /// <summary>
        /// Optional lets C# callers omit ConnectionString. The omitted value is sent as
        /// Type.Missing, which the marshaler turns into a VT_ERROR VARIANT holding
        /// DISP_E_PARAMNOTFOUND, the COM way of marking an argument as absent. Passing a string
        /// sends VT_BSTR instead.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Session Login(
            [System.Runtime.InteropServices.InAttribute()]
            [System.Runtime.InteropServices.OptionalAttribute()]
            [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object ConnectionString);

        /// <summary>
        /// Each read makes a COM call that returns the Connections collection wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        Connections Connections {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Gives the collection that CostObjectDefinitions enumerates; its elements are
        /// CostObjectDefinition wrappers.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        CostObjectDefinitions CostObjectDefinitions {
            [System.Runtime.InteropServices.DispIdAttribute(13)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// filePath is required, while OwnerName and connString are optional VARIANTs that are
        /// omitted the same way as Login's argument. A call can therefore pass only the path, or a
        /// path and owner without a connection string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Project OpenProject(
                    [System.Runtime.InteropServices.InAttribute()]
                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string filePath,
                    [System.Runtime.InteropServices.InAttribute()]
                    [System.Runtime.InteropServices.OptionalAttribute()]
                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object OwnerName,
                    [System.Runtime.InteropServices.InAttribute()]
                    [System.Runtime.InteropServices.OptionalAttribute()]
                    [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object connString);

        /// <summary>
        /// GridType is a plain BSTR with no enum behind it, so nothing on the managed side checks
        /// which values are accepted.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        GridOptions NewGridOptions([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string GridType);

        /// <summary>
        /// DispIds need not follow declaration order: 30 sits before 28 here, and only the numbers
        /// matter to IDispatch callers.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        ActivityTypes ActivityTypes {
            [System.Runtime.InteropServices.DispIdAttribute(30)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Takes no arguments and returns nothing. A failure HRESULT from the server still surfaces
        /// as a managed exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        void CloseApplication();
    }

    /// <summary>
    /// One input of a cost object. Value is untyped, and Definition returns the descriptor whose
    /// DataType code classifies it, with Unit and Note held alongside.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("733C52D9-74EB-4B0B-B9DE-FA679AE0EED0")]
    public interface Input {
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string Note {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Value crosses as a VARIANT in both directions. Assigning an int sends VT_I4, a double
        /// VT_R8, a string VT_BSTR, a DateTime VT_DATE and null VT_EMPTY. Reads come back as the
        /// matching .NET type, so cast only after checking.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        object Value {
            [System.Runtime.InteropServices.DispIdAttribute(7)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(7)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// Unit is settable like Note. The string is passed as a BSTR, and any check on allowed
        /// units happens only on the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        string Unit {
            [System.Runtime.InteropServices.DispIdAttribute(8)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(8)]
            [param: System.Runtime.InteropServices.InAttribute()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Read-only identifier; unlike Value, Unit and Note, it cannot be assigned from managed
        /// code.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        string Id {
            [System.Runtime.InteropServices.DispIdAttribute(19)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(21)]
        InputDefinition Definition {
            [System.Runtime.InteropServices.DispIdAttribute(21)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    /// Descriptor reached through Input.Definition, pairing Name and InternalName with a DataTypes
    /// code.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("4DA7C1B5-9C18-4A75-BC62-EB9E40998687")]
    public interface InputDefinition {
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string InternalName {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Arrives as a 32-bit integer cast to DataTypes without validation, so unnamed codes pass
        /// through as shown for the enum.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        DataTypes DataType {
            [System.Runtime.InteropServices.DispIdAttribute(8)]
            get;
        }
    }

    /// <summary>
    /// Reached through CostObject.Inputs. It offers only enumeration, so finding one input means
    /// looping and comparing its Id or Name.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("2628193A-EDE5-4561-AD92-FCF9906F1F80")]
    [System.Reflection.DefaultMemberAttribute("Item")]
    public interface Inputs : System.Collections.IEnumerable {
        /// <summary>
        /// Same DISPID_NEWENUM enumerator marshaling as the other collections. A foreach typed as
        /// Input casts each element and throws InvalidCastException if one does not support the
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler,
            MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }
}
