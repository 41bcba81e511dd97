/*
 * Declares a late-bound COM dispatch interface through which .NET code reads and changes a
 * ModelCenter object variable. It covers the variable's own state, its precedent and dependent
 * graph, metadata, and its named members, including their values, array dimensions, bounds, enums,
 * units and file-backed contents. Every call goes through IDispatch::Invoke and is matched by the
 * number in each DispId attribute, not by its position in the interface. Because of this,
 * renumbering a DispId silently binds a call to a different server member, while reordering
 * declarations changes nothing. ComImport means the runtime only wraps an existing COM object; the
 * interface can't be instantiated with new.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ModelCenter
{
    /// <summary>
    /// Represents a single object variable that can have connections to objects INSIDE a model, which are its
    /// Direct Inputs, or outside of a model, which are its Direct Outputs.  A direct input is a Double,
    /// Integer, String, or Boolean variable.
    /// </summary>
    /// <remarks>
    /// An ObjectVariable is any variable that can have components connected to it.  Data type variables cannot
    /// have components connected to them.
    /// </remarks>
    [ComImport]
    [Guid("989FF781-95F2-4CFA-A10E-57D169BDD0F3")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IObjectVariable
    {
        /// <summary>
        /// Read/write flag at dispatch id 17. Both accessors repeat the property's id because a
        /// dispatch property get and put share one number and are told apart only by the invoke
        /// kind.
        /// </summary>
        [DispId(17)]
        bool hasChanged { [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] set; }

        /// <summary>
        /// Read/write flag at dispatch id 18, declared like hasChanged; its getter and setter must
        /// keep the same id.
        /// </summary>
        [DispId(18)]
        bool hide { [MethodImpl(MethodImplOptions.InternalCall), DispId(18)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(18)] set; }

        /// <summary>
        /// The owning component crosses the boundary as a raw IDispatch pointer in both directions.
        /// The getter therefore yields a runtime-callable wrapper typed as object, which the caller
        /// must cast to a known interface. The setter needs an object that exposes IDispatch.
        /// </summary>
        [DispId(22)]
        object OwningComponent { [MethodImpl(MethodImplOptions.InternalCall), DispId(22)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(22)] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        /// <summary>
        /// The value is exchanged as a BSTR string in both directions, whatever type the variable
        /// has, so callers must parse or format the text themselves. Its id sits in the 1000-range
        /// with the member calls rather than with the low-numbered variable calls.
        /// </summary>
        [DispId(1001)]
        string value { [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] [param: MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// Text property marshaled as a BSTR at id 1002. A null string from managed code is passed
        /// as a null BSTR.
        /// </summary>
        [DispId(1002)]
        string description { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [param: MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// Indicates whether the variable is valid.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        bool isValid();

        /// <summary>
        /// Makes an object variable valid, if it is not already.  If the variable is not valid, and
        /// isValid() is called, you will not be able to call variable data access methods, such as getValue(),
        /// setValue(), or directPrecedents() until the variable has been validated.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void validate();

        /// <summary>
        /// Returns the name of the object variable, which is the name of the variable relative to the owning component.
        /// No leading (absolute) pathname is included in the returned name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();

        /// <summary>
        /// Returns the name of the object, which is the full pathname (relative to the Model Center root) of the var item.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();

        /// <summary>
        /// Returns the type of the object variable!
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();

        /// <summary>
        /// Returns true if and only if this variable is an input to the owning model.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        bool isInput();

        /// <summary>
        /// Returns a string representation of the contents of the variable with all Strings
        /// surrounded by ' (single quote) characters, followed by a  ; (semicolon) syntax delimiter, followed by
        /// a new line character, so that the output can be directly compiled by the Model Script engine.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();

        /// <summary>
        /// Initializes an ObjectVariable to a string
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);

        /// <summary>
        /// Has the same signature as toString but is a separate server entry at id 9, so the two
        /// are told apart only by their dispatch numbers.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();

        /// <summary>
        /// Takes no arguments and returns nothing, so its effect can be seen only through isValid
        /// or later calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void invalidate();

        /// <summary>
        /// Both arguments are optional VARIANTs. If a C# caller omits them, Type.Missing is passed,
        /// which arrives as a missing-parameter VARIANT, so the server applies its own default. The
        /// result comes back as an IDispatch wrapper that has to be cast before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Mirrors directPrecedents at id 12, with the same two optional VARIANT arguments and an
        /// IDispatch result.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Takes only the single optional reserved argument and no followSuspended flag, unlike the
        /// directPrecedents/precedents calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Counterpart of precedentLinks at id 14, with the same lone optional reserved argument
        /// and an IDispatch result.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Has the same argument shape as directPrecedents but a distinct id, 15. Passing a boolean
        /// boxed into object for followSuspended sends it as a VARIANT of that type.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Counterpart of precedents at id 16. Any caller that swaps ids between this group of four
        /// graph calls gets the opposite direction without an error.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Id 19 sits between the property ids 18 and 22. The gaps in the low range are filled by
        /// the properties, not by missing methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        bool isInputToComponent();

        /// <summary>
        /// Separate entry from isInput (id 6) and isInputToComponent (id 19), despite its similar
        /// name. Each is invoked independently.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        bool isInputToModel();

        /// <summary>
        /// The two ModelCenter enum arguments travel as their integer values. The value is a
        /// VARIANT whose runtime type is set by whatever object the caller boxes. All five
        /// arguments are required positionally.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, ModelCenter.MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, ModelCenter.MetadataAccess access, bool archive);

        /// <summary>
        /// Returns whatever VARIANT the server holds under the name, converted back to a managed
        /// object. A SAFEARRAY comes back as a System.Array and an empty VARIANT as null.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);

        /// <summary>
        /// Parameterless string getter at id 1011, returned as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1011)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getClassURL();

        /// <summary>
        /// The member name is a BSTR and the result is a VARIANT, so the managed type of the
        /// returned object depends on the member's stored type and must be checked before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1012)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMemberValue([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Same signature as getMemberValue at its own id, 1013; the pair is distinguished only by
        /// the dispatch number.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1013)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMemberValueAbsolute([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Unlike getMemberValue, the value goes in as a BSTR rather than a VARIANT, so numbers and
        /// booleans must be formatted as text by the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1014)]
        void setMemberValue([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string value);

        /// <summary>
        /// Takes three BSTRs: the member name, its text value and a type name string. The type is
        /// passed as free text, not as an enum.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1015)]
        void setMember([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string value, [MarshalAs(UnmanagedType.BStr)] string type);

        /// <summary>
        /// Takes one member name. Its pairing with hasMember (id 1022) lets a caller check for
        /// existence before deleting.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1016)]
        void deleteMember([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Takes no arguments and affects all members at once, in contrast to deleteMember's single
        /// name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1017)]
        void deleteAllMembers();

        /// <summary>
        /// Invokes a server-side method by name with no argument list. Any result returns as a
        /// VARIANT converted to object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1018)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object callMethod([MarshalAs(UnmanagedType.BStr)] string method);

        /// <summary>
        /// Parameterless boolean query at id 1019, marshaled as a dispatch boolean.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1019)]
        bool isNonStrictType();

        /// <summary>
        /// Returns the serialized form as one BSTR. fromXML at id 1021 accepts the same string type
        /// for the reverse direction.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1020)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toXML();

        /// <summary>
        /// Takes a single BSTR named str and returns nothing, so the server reports failures only
        /// as exceptions from the dispatch call.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1021)]
        void fromXML([MarshalAs(UnmanagedType.BStr)] string str);

        /// <summary>
        /// Boolean check by member name that can guard the get/set/delete member calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1022)]
        bool hasMember([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Boolean check by member name, usable before calling getMemberLowerBound or
        /// getMemberUpperBound, which return double.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1023)]
        bool isNumericMember([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// No arguments and no result, at id 1024.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1024)]
        void reinitialize();

        /// <summary>
        /// The optional dim VARIANT allows omitting the dimension for simple members. With an index
        /// such as 0 passed boxed, it is sent as an integer VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1025)]
        int getMemberLength([MarshalAs(UnmanagedType.BStr)] string member, [Optional, MarshalAs(UnmanagedType.Struct)] object dim);

        /// <summary>
        /// The length is a plain int, but dim is an optional VARIANT, as in getMemberLength, so the
        /// pair takes matching arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1026)]
        void setMemberLength([MarshalAs(UnmanagedType.BStr)] string member, int length, [Optional, MarshalAs(UnmanagedType.Struct)] object dim);

        /// <summary>
        /// Only d1 is a required int; d2 to d10 are optional VARIANTs, giving at most ten
        /// dimensions per call. For example, a 3 by 4 member passes d1 = 3 and d2 = 4 and leaves
        /// the rest omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1027)]
        void setMemberDimensions([MarshalAs(UnmanagedType.BStr)] string member, int d1, [Optional, MarshalAs(UnmanagedType.Struct)] object d2, [Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct)] object d4, [Optional, MarshalAs(UnmanagedType.Struct)] object d5, [Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, MarshalAs(UnmanagedType.Struct)] object d7, [Optional, MarshalAs(UnmanagedType.Struct)] object d8, [Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, MarshalAs(UnmanagedType.Struct)] object d10);

        /// <summary>
        /// Returns the dimension count as an int, which gives the number of entries to expect from
        /// getMemberDimensions.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1028)]
        int getMemberNumDimensions([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// The sizes come back in a VARIANT. A SAFEARRAY inside it becomes a managed array, so the
        /// caller must cast the object before indexing.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1029)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMemberDimensions([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Returns the member's type as a BSTR, in the same free-text form that setMember accepts
        /// for its type argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1030)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberType([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// The has-bound checks at ids 1031 and 1032 return booleans. getMemberLowerBound and
        /// getMemberUpperBound return a bare double with no presence flag, so check these first.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1031)]
        bool hasMemberLowerBound([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Upper-bound counterpart of hasMemberLowerBound, at the next dispatch id.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1032)]
        bool hasMemberUpperBound([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Returns the bound as a double directly rather than as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1033)]
        double getMemberLowerBound([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Takes the bound as a double alongside the member name, matching the getter's type.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1034)]
        void setMemberLowerBound([MarshalAs(UnmanagedType.BStr)] string member, double lowerBound);

        /// <summary>
        /// Upper-bound getter returning a double, paired with setMemberUpperBound at id 1036.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1035)]
        double getMemberUpperBound([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Sets the upper bound from a double. It mirrors setMemberLowerBound at the adjacent id.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1036)]
        void setMemberUpperBound([MarshalAs(UnmanagedType.BStr)] string member, double upperBound);

        /// <summary>
        /// Enum values come back as a single BSTR rather than an array, so any list structure lives
        /// inside the text.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1037)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberEnumValues([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Takes the enum values as one BSTR, in the same single-string form getMemberEnumValues
        /// returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1038)]
        void setMemberEnumValues([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string enumValues);

        /// <summary>
        /// Aliases also travel as a single BSTR, paired with setMemberEnumAliases at id 1040.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1039)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberEnumAliases([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Writes the aliases from one BSTR string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1040)]
        void setMemberEnumAliases([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string enumAliases);

        /// <summary>
        /// Per-member description getter, distinct from the variable-level description property at
        /// id 1002.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1041)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberDescription([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Sets a per-member description from a BSTR, leaving the variable's own description
        /// property untouched.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1042)]
        void setMemberDescription([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string description);

        /// <summary>
        /// Returns the units string for one member.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1043)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberUnits([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Writes a member's units as plain text.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1044)]
        void setMemberUnits([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string units);

        /// <summary>
        /// Generic string property lookup keyed by member and property name, both BSTRs. The result
        /// is always text.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1045)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMemberProperty([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string propertyName);

        /// <summary>
        /// Writes a named string property on a member. All three arguments are BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1046)]
        void setMemberProperty([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string propertyName, [MarshalAs(UnmanagedType.BStr)] string propertyValue);

        /// <summary>
        /// Returns a VARIANT. When it holds a SAFEARRAY the managed result is an array that must be
        /// cast before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1047)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMemberList([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Takes no member name and returns a VARIANT list, so it applies to the object itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1048)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMethodList();

        /// <summary>
        /// The encoding argument is a required VARIANT despite being typed object, so a caller has
        /// to supply a value in that position.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1049)]
        void toFile([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string fileName, [MarshalAs(UnmanagedType.Struct)] object encoding);

        /// <summary>
        /// Takes no encoding argument, unlike toFile, only the member and the file name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1050)]
        void fromFile([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string fileName);

        /// <summary>
        /// Has the same three-argument shape as toFile at its own id, 1051, with the encoding still
        /// required.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1051)]
        void toFileAbsolute([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string fileName, [MarshalAs(UnmanagedType.Struct)] object encoding);

        /// <summary>
        /// Per-member boolean getter, paired with setIsBinary at id 1053.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1052)]
        bool getIsBinary([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Sets the binary flag for the named member from a plain bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1053)]
        void setIsBinary([MarshalAs(UnmanagedType.BStr)] string member, bool isBinary);

        /// <summary>
        /// Returns a per-member file name as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1054)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFileName([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Writes the per-member file name as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1055)]
        void setFileName([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string fileName);

        /// <summary>
        /// Returns a per-member file extension string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1056)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFileExtension([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Writes the file extension for a member.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1057)]
        void setFileExtension([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string fileExtension);

        /// <summary>
        /// The index arguments start a new id block at 1101. d1 is required and d2 to d10 are
        /// optional VARIANTs, so up to ten indices select one element. For example, a
        /// two-dimensional member is read with d1 = row and d2 = column.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1101)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getArrayMemberValueAbsolute([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.Struct)] object d1, [Optional, MarshalAs(UnmanagedType.Struct)] object d2, [Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct)] object d4, [Optional, MarshalAs(UnmanagedType.Struct)] object d5, [Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, MarshalAs(UnmanagedType.Struct)] object d7, [Optional, MarshalAs(UnmanagedType.Struct)] object d8, [Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, MarshalAs(UnmanagedType.Struct)] object d10);

        /// <summary>
        /// Same ten-index shape as the absolute version but at id 1102. The element arrives as a
        /// VARIANT-converted object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1102)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getArrayMemberValue([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.Struct)] object d1, [Optional, MarshalAs(UnmanagedType.Struct)] object d2, [Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct)] object d4, [Optional, MarshalAs(UnmanagedType.Struct)] object d5, [Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, MarshalAs(UnmanagedType.Struct)] object d7, [Optional, MarshalAs(UnmanagedType.Struct)] object d8, [Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, MarshalAs(UnmanagedType.Struct)] object d10);

        /// <summary>
        /// The new element value is a BSTR that comes before the indices. d1 is required and up to
        /// nine more indices are optional.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1103)]
        void setArrayMemberValue([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.BStr)] string value, [MarshalAs(UnmanagedType.Struct)] object d1, [Optional, MarshalAs(UnmanagedType.Struct)] object d2, [Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct)] object d4, [Optional, MarshalAs(UnmanagedType.Struct)] object d5, [Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, MarshalAs(UnmanagedType.Struct)] object d7, [Optional, MarshalAs(UnmanagedType.Struct)] object d8, [Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, MarshalAs(UnmanagedType.Struct)] object d10);

        /// <summary>
        /// Returns the whole array member in one VARIANT, which arrives as a managed array when the
        /// server sends a SAFEARRAY.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1104)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getArrayMemberAbsolute([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// Whole-array getter at id 1105, separate from the absolute version at 1104.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1105)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getArrayMember([MarshalAs(UnmanagedType.BStr)] string member);

        /// <summary>
        /// The array is passed as a VARIANT. A managed array boxed into object is marshaled as a
        /// SAFEARRAY of the matching element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1106)]
        void setArrayMember([MarshalAs(UnmanagedType.BStr)] string member, [MarshalAs(UnmanagedType.Struct)] object array);
    };
}
