/// <summary>
/// Bridges native callers to ADO.NET objects (OLE DB and SqlClient classes, DataSet, DataTable and
/// DataRow types, and SqlTypes values) by keeping each managed object alive in a GCHandle and
/// storing that handle's 64-bit value in the first eight bytes of a caller-supplied native struct.
/// Alloc and Set methods create a handle and write it into the slot. Get methods read the slot back
/// and cast the handle's target to the expected type, Retarget methods swap the object behind an
/// existing handle, and Release methods free the handle and zero the slot. The wrappers between
/// them unwrap a slot, call one framework member and return a plain value or a new slot. The
/// mapping methods at the top turn the program's own value enums into framework enums, using a
/// fixed fallback for values they do not list.
/// </summary>
internal class Module1 {
    /// <summary>
    /// Native import that returns a pointer to the character data of a native string object;
    /// callers copy it at once with new string(char*), which reads up to the first null character,
    /// so the pointer is never stored.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* GetStringBuffer(ATL.oh* p0);
    /// <summary>
    /// Native allocator used for fresh eight-byte slots that will hold one 64-bit handle value;
    /// callers treat a null result as allocation failure and return null themselves.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* AllocateNew(ulong p0);
    /// <summary>
    /// Native release for blocks from AllocateNew, taking the block and its size; the slot-creating
    /// helpers call it only from a finally block, with the same eight-byte size they allocated.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void delete(void* p0, ulong p1);

    /// <summary>
    /// Translates the program's schema enum into the matching OleDbSchemaGuid field by name, one
    /// case per member; for example SchemaGuidVal.Indexes yields OleDbSchemaGuid.Indexes, and any
    /// value not named in the switch ends at the fallback return below.
    /// </summary>
    internal static System.Guid GetSchemaGuid(SchemaGuidVal g) {
        switch (g) {
        case SchemaGuidVal.Assertions:
            return System.Data.OleDb.OleDbSchemaGuid.Assertions;
        case SchemaGuidVal.Catalogs:
            return System.Data.OleDb.OleDbSchemaGuid.Catalogs;
        case SchemaGuidVal.Character_Sets:
            return System.Data.OleDb.OleDbSchemaGuid.Character_Sets;
        case SchemaGuidVal.Check_Constraints:
            return System.Data.OleDb.OleDbSchemaGuid.Check_Constraints;
        case SchemaGuidVal.Check_Constraints_By_Table:
            return System.Data.OleDb.OleDbSchemaGuid.Check_Constraints_By_Table;
        case SchemaGuidVal.Collations:
            return System.Data.OleDb.OleDbSchemaGuid.Collations;
        case SchemaGuidVal.Column_Domain_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.Column_Domain_Usage;
        case SchemaGuidVal.Column_Privileges:
            return System.Data.OleDb.OleDbSchemaGuid.Column_Privileges;
        case SchemaGuidVal.Columns:
            return System.Data.OleDb.OleDbSchemaGuid.Columns;
        case SchemaGuidVal.Constraint_Column_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.Constraint_Column_Usage;
        case SchemaGuidVal.Constraint_Table_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.Constraint_Table_Usage;
        case SchemaGuidVal.DbInfoKeywords:
            return System.Data.OleDb.OleDbSchemaGuid.DbInfoKeywords;
        case SchemaGuidVal.DbInfoLiterals:
            return System.Data.OleDb.OleDbSchemaGuid.DbInfoLiterals;
        case SchemaGuidVal.Foreign_Keys:
            return System.Data.OleDb.OleDbSchemaGuid.Foreign_Keys;
        case SchemaGuidVal.Indexes:
            return System.Data.OleDb.OleDbSchemaGuid.Indexes;
        case SchemaGuidVal.Key_Column_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.Key_Column_Usage;
        case SchemaGuidVal.Primary_Keys:
            return System.Data.OleDb.OleDbSchemaGuid.Primary_Keys;
        case SchemaGuidVal.Procedure_Columns:
            return System.Data.OleDb.OleDbSchemaGuid.Procedure_Columns;
        case SchemaGuidVal.Procedure_Parameters:
            return System.Data.OleDb.OleDbSchemaGuid.Procedure_Parameters;
        case SchemaGuidVal.Procedures:
            return System.Data.OleDb.OleDbSchemaGuid.Procedures;
        case SchemaGuidVal.Provider_Types:
            return System.Data.OleDb.OleDbSchemaGuid.Provider_Types;
        case SchemaGuidVal.Referential_Constraints:
            return System.Data.OleDb.OleDbSchemaGuid.Referential_Constraints;
        case SchemaGuidVal.SchemaGuids:
            return System.Data.OleDb.OleDbSchemaGuid.SchemaGuids;
        case SchemaGuidVal.Schemata:
            return System.Data.OleDb.OleDbSchemaGuid.Schemata;
        case SchemaGuidVal.Sql_Languages:
            return System.Data.OleDb.OleDbSchemaGuid.Sql_Languages;
        case SchemaGuidVal.Statistics:
            return System.Data.OleDb.OleDbSchemaGuid.Statistics;
        case SchemaGuidVal.Table_Constraints:
            return System.Data.OleDb.OleDbSchemaGuid.Table_Constraints;
        case SchemaGuidVal.Table_Privileges:
            return System.Data.OleDb.OleDbSchemaGuid.Table_Privileges;
        case SchemaGuidVal.Table_Statistics:
            return System.Data.OleDb.OleDbSchemaGuid.Table_Statistics;
        // Tables has no return of its own: the break leaves the switch and reaches the final
        // return, so it gets the same guid as an unlisted value.
        case SchemaGuidVal.Tables:
            break;
        case SchemaGuidVal.Tables_Info:
            return System.Data.OleDb.OleDbSchemaGuid.Tables_Info;
        case SchemaGuidVal.Translations:
            return System.Data.OleDb.OleDbSchemaGuid.Translations;
        case SchemaGuidVal.Trustee:
            return System.Data.OleDb.OleDbSchemaGuid.Trustee;
        case SchemaGuidVal.Usage_Privileges:
            return System.Data.OleDb.OleDbSchemaGuid.Usage_Privileges;
        case SchemaGuidVal.View_Column_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.View_Column_Usage;
        case SchemaGuidVal.View_Table_Usage:
            return System.Data.OleDb.OleDbSchemaGuid.View_Table_Usage;
        case SchemaGuidVal.Views:
            return System.Data.OleDb.OleDbSchemaGuid.Views;
        }
        // Shared exit for SchemaGuidVal.Tables and for any value not listed in the switch, such as
        // an integer cast into the enum.
        return System.Data.OleDb.OleDbSchemaGuid.Tables;
    }

    /// <summary>
    /// Maps the program's command type to System.Data.CommandType; Text and every value not
    /// recognised below both end at the final return of CommandType.Text.
    /// </summary>
    internal static System.Data.CommandType GetCommandType(CommandTypeVal g) {
        switch (g) {
        case CommandTypeVal.Text:
            break;
        case CommandTypeVal.TableDirect:
            return System.Data.CommandType.TableDirect;
        default:
            // StoredProcedure is matched inside the default branch rather than as its own case;
            // the result is the same as a separate case would give.
            if (g == CommandTypeVal.StoredProcedure) {
                return System.Data.CommandType.StoredProcedure;
            }
            break;
        }
        return System.Data.CommandType.Text;
    }

    /// <summary>
    /// Inverse of GetCommandType: the three framework values map back one to one, so a round trip
    /// through both methods returns the starting value, and anything else becomes Text.
    /// </summary>
    internal static CommandTypeVal GetCommandTypeVal(System.Data.CommandType g) {
        switch (g) {
        case System.Data.CommandType.Text:
            break;
        case System.Data.CommandType.StoredProcedure:
            return CommandTypeVal.StoredProcedure;
        default:
            if (g == System.Data.CommandType.TableDirect) {
                return CommandTypeVal.TableDirect;
            }
            break;
        }
        return CommandTypeVal.Text;
    }

    /// <summary>
    /// Maps the program's OLE DB type enum to OleDbType by matching member names; Integer and any
    /// unlisted value fall through to OleDbType.Integer at the end.
    /// </summary>
    internal static System.Data.OleDb.OleDbType GetOleDbType(OleDbTypeVal g) {
        switch (g) {
        case OleDbTypeVal.BigInt:
            return System.Data.OleDb.OleDbType.BigInt;
        case OleDbTypeVal.Binary:
            return System.Data.OleDb.OleDbType.Binary;
        case OleDbTypeVal.Boolean:
            return System.Data.OleDb.OleDbType.Boolean;
        case OleDbTypeVal.BSTR:
            return System.Data.OleDb.OleDbType.BSTR;
        case OleDbTypeVal.Char:
            return System.Data.OleDb.OleDbType.Char;
        case OleDbTypeVal.Currency:
            return System.Data.OleDb.OleDbType.Currency;
        case OleDbTypeVal.Date:
            return System.Data.OleDb.OleDbType.Date;
        case OleDbTypeVal.DBDate:
            return System.Data.OleDb.OleDbType.DBDate;
        case OleDbTypeVal.DBTime:
            return System.Data.OleDb.OleDbType.DBTime;
        case OleDbTypeVal.DBTimeStamp:
            return System.Data.OleDb.OleDbType.DBTimeStamp;
        case OleDbTypeVal.Decimal:
            return System.Data.OleDb.OleDbType.Decimal;
        case OleDbTypeVal.Double:
            return System.Data.OleDb.OleDbType.Double;
        case OleDbTypeVal.Empty:
            return System.Data.OleDb.OleDbType.Empty;
        case OleDbTypeVal.Error:
            return System.Data.OleDb.OleDbType.Error;
        case OleDbTypeVal.Filetime:
            return System.Data.OleDb.OleDbType.Filetime;
        case OleDbTypeVal.Guid:
            return System.Data.OleDb.OleDbType.Guid;
        case OleDbTypeVal.IDispatch:
            return System.Data.OleDb.OleDbType.IDispatch;
        // Integer breaks out of the switch and is answered by the fallback return, which gives the
        // same OleDbType.Integer as a direct return would.
        case OleDbTypeVal.Integer:
            break;
        case OleDbTypeVal.IUnknown:
            return System.Data.OleDb.OleDbType.IUnknown;
        case OleDbTypeVal.LongVarBinary:
            return System.Data.OleDb.OleDbType.LongVarBinary;
        case OleDbTypeVal.LongVarChar:
            return System.Data.OleDb.OleDbType.LongVarChar;
        case OleDbTypeVal.LongVarWChar:
            return System.Data.OleDb.OleDbType.LongVarWChar;
        case OleDbTypeVal.Numeric:
            return System.Data.OleDb.OleDbType.Numeric;
        case OleDbTypeVal.PropVariant:
            return System.Data.OleDb.OleDbType.PropVariant;
        case OleDbTypeVal.Single:
            return System.Data.OleDb.OleDbType.Single;
        case OleDbTypeVal.SmallInt:
            return System.Data.OleDb.OleDbType.SmallInt;
        case OleDbTypeVal.TinyInt:
            return System.Data.OleDb.OleDbType.TinyInt;
        case OleDbTypeVal.UnsignedBigInt:
            return System.Data.OleDb.OleDbType.UnsignedBigInt;
        case OleDbTypeVal.UnsignedInt:
            return System.Data.OleDb.OleDbType.UnsignedInt;
        case OleDbTypeVal.UnsignedSmallInt:
            return System.Data.OleDb.OleDbType.UnsignedSmallInt;
        case OleDbTypeVal.UnsignedTinyInt:
            return System.Data.OleDb.OleDbType.UnsignedTinyInt;
        case OleDbTypeVal.VarBinary:
            return System.Data.OleDb.OleDbType.VarBinary;
        case OleDbTypeVal.VarChar:
            return System.Data.OleDb.OleDbType.VarChar;
        case OleDbTypeVal.Variant:
            return System.Data.OleDb.OleDbType.Variant;
        case OleDbTypeVal.VarNumeric:
            return System.Data.OleDb.OleDbType.VarNumeric;
        case OleDbTypeVal.VarWChar:
            return System.Data.OleDb.OleDbType.VarWChar;
        case OleDbTypeVal.WChar:
            return System.Data.OleDb.OleDbType.WChar;
        }
        return System.Data.OleDb.OleDbType.Integer;
    }

    /// <summary>
    /// Creates a new OleDbCommand, wraps it in a GCHandle and writes the handle's value as a 64-bit
    /// integer into the first eight bytes at b; the caller owns that handle and must free it
    /// through ReleaseOleDbCommandHandle.
    /// </summary>
    internal static unsafe NLI_OleDbCommand* AllocOleDbCommand(NLI_OleDbCommand* b) {
        // GCHandle.Alloc with one argument makes a Normal handle: it keeps the command reachable
        // until Free is called but does not pin it, so the slot stores the handle value and never
        // the object's address.
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.OleDb.OleDbCommand());
        *(long*)b = (long)d.ToPointer();
        // Returning the same pointer lets native code allocate and initialise a slot in a single
        // expression.
        return b;
    }

    /// <summary>
    /// Wraps an existing command rather than creating one, so the slot and any managed code holding
    /// g share the same instance and see each other's changes.
    /// </summary>
    internal static unsafe NLI_OleDbCommand* AllocOleDbCommandFrom(NLI_OleDbCommand* b, System.Data.OleDb.OleDbCommand g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Reads the command's CommandType and maps it back to the program's enum with the same rules
    /// as GetCommandTypeVal; any framework value other than StoredProcedure or TableDirect reports
    /// Text.
    /// </summary>
    internal static unsafe CommandTypeVal GetCommandTypeOfCommand(NLI_OleDbCommand* b) {
        // The pointer is reinterpreted only so that GetOleDbCommand can read the same first eight
        // bytes that AllocOleDbCommand wrote.
        System.Data.CommandType g = GetOleDbCommand((fj*)b).CommandType;
        if (g == System.Data.CommandType.StoredProcedure) {
            return CommandTypeVal.StoredProcedure;
        }
        if (g == System.Data.CommandType.TableDirect) {
            return CommandTypeVal.TableDirect;
        }
        return CommandTypeVal.Text;
    }

    /// <summary>
    /// Converts the requested type with GetCommandType before assigning, so an unlisted enum value
    /// sets CommandType.Text instead of passing an invalid value to the command.
    /// </summary>
    internal static unsafe void SetCommandTypeOfCommand(NLI_OleDbCommand* b, CommandTypeVal type) {
        System.Data.OleDb.OleDbCommand g = GetOleDbCommand((fj*)b);
        g.CommandType = GetCommandType(type);
    }

    /// <summary>
    /// Creates an OleDbConnection with no connection string and stores its handle in the slot; a
    /// connection string has to be set before OpenOleDbConnection can succeed.
    /// </summary>
    internal static unsafe NLI_OleDbConnection* AllocOleDbConnection(NLI_OleDbConnection* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.OleDb.OleDbConnection());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to an existing connection; the slot shares that instance rather than a copy.
    /// </summary>
    internal static unsafe NLI_OleDbConnection* AllocOleDbConnectionFrom(NLI_OleDbConnection* b, System.Data.OleDb.OleDbConnection g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Copies the native string into a managed string and passes it to the OleDbConnection
    /// constructor, which parses it and throws ArgumentException on malformed syntax; in that case
    /// no handle is written and b is left as it was.
    /// </summary>
    internal static unsafe NLI_OleDbConnection* AllocOleDbConnectionFromString(NLI_OleDbConnection* b, ATL.cc* conn) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.OleDb.OleDbConnection(new string(GetStringBuffer((ATL.oh*)conn))));
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Opens the connection held in the slot; OleDbConnection.Open throws InvalidOperationException
    /// when the connection is already open, and provider errors surface as OleDbException.
    /// </summary>
    internal static unsafe void OpenOleDbConnection(NLI_OleDbConnection* b) {
        GetOleDbConnection((fi*)b).Open();
    }

    /// <summary>
    /// Creates an empty OleDbDataAdapter with no commands or connection attached and stores its
    /// handle in the slot.
    /// </summary>
    internal static unsafe NLI_OleDbDataAdapter* AllocOleDbDataAdapter(NLI_OleDbDataAdapter* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.OleDb.OleDbDataAdapter());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a System.Type object so native code can hold onto it and pass it back to
    /// managed calls later.
    /// </summary>
    internal static unsafe NLI_Type* AllocType(NLI_Type* b, System.Type g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Wraps a reader produced elsewhere; the reader still belongs to its command and connection,
    /// so closing those affects what the slot can read.
    /// </summary>
    internal static unsafe NLI_OleDbDataReader* AllocOleDbDataReader(NLI_OleDbDataReader* b, System.Data.OleDb.OleDbDataReader g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the number of columns in the current result set of the reader held in the slot.
    /// </summary>
    internal static unsafe int GetOleDbFieldCount(NLI_OleDbDataReader* b) {
        return GetOleDbDataReader((ff*)b).FieldCount;
    }

    /// <summary>
    /// The U1 marshalling returns the bool to native code as a single byte rather than a four-byte
    /// value.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool OleDbReaderHasRows(NLI_OleDbDataReader* b) {
        return GetOleDbDataReader((ff*)b).HasRows;
    }

    /// <summary>
    /// Reports whether the reader has been closed; unlike most reader members, this property can
    /// still be read afterwards.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool OleDbReaderIsClosed(NLI_OleDbDataReader* b) {
        return GetOleDbDataReader((ff*)b).IsClosed;
    }

    /// <summary>
    /// RecordsAffected is -1 for SELECT statements and counts the changed rows for INSERT, UPDATE
    /// and DELETE.
    /// </summary>
    internal static unsafe int GetOleDbRecordsAffected(NLI_OleDbDataReader* b) {
        return GetOleDbDataReader((ff*)b).RecordsAffected;
    }

    /// <summary>
    /// Boxes a default SqlInt32, which reports IsNull as true, and stores a handle to that box in
    /// the slot.
    /// </summary>
    internal static unsafe NLI_SqlInt* AllocSqlInt32(NLI_SqlInt* b) {
        System.Data.SqlTypes.SqlInt32 d;
        d = default(System.Data.SqlTypes.SqlInt32);
        // The handle holds a boxed copy of d, so any later change to the local struct does not
        // reach native callers; replacing the value means storing a new box.
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Allocates a new eight-byte slot and fills it with a handle to the runtime type of the value
    /// held in b; the caller owns both the returned block and the handle inside it.
    /// </summary>
    internal static unsafe NLI_Type* GetObjectType(NLI_SqlInt* b) {
        // Eight bytes is exactly one 64-bit handle value, the same layout every Alloc and Set
        // method writes.
        NLI_Type* d = (NLI_Type*)AllocateNew(8ul);
        // Success flag for the finally block: it is set just before each normal return, so the
        // block is freed only when an exception escapes between allocation and return.
        bool i = false;
        try {
            // A null block from the native allocator is passed back as null; the flag is set first
            // so the finally block does not try to free it.
            if (d == null) {
                i = true;
                return null;
            }
            // GetType on a boxed struct returns the struct's own type, so a slot filled by
            // AllocSqlInt32 yields typeof(SqlInt32); a slot that holds no object makes the call
            // throw NullReferenceException, and the block is then freed.
            System.IntPtr h = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)GetSqlIntValue((fe*)b).GetType());
            *(long*)d = (long)h.ToPointer();
            i = true;
            return d;
        } finally {
            if (!i) {
                delete((void*)d, 8ul);
            }
        }
    }

    /// <summary>
    /// Boxes a default SqlBoolean, whose IsNull is true, and stores a handle to the box.
    /// </summary>
    internal static unsafe NLI_SqlBoolean* AllocSqlBoolean(NLI_SqlBoolean* b) {
        System.Data.SqlTypes.SqlBoolean d;
        d = default(System.Data.SqlTypes.SqlBoolean);
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes a default SqlString, whose IsNull is true, and stores a handle to the box.
    /// </summary>
    internal static unsafe NLI_SqlString* AllocSqlString(NLI_SqlString* b) {
        System.Data.SqlTypes.SqlString d;
        d = default(System.Data.SqlTypes.SqlString);
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes a default SqlGuid, which is null until a value is assigned, and stores a handle to it.
    /// </summary>
    internal static unsafe NLI_SqlGuid* AllocSqlGuid(NLI_SqlGuid* b) {
        System.Data.SqlTypes.SqlGuid d;
        d = default(System.Data.SqlTypes.SqlGuid);
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes a default SqlBinary, which holds no byte array and so reports IsNull, and stores a
    /// handle to it.
    /// </summary>
    internal static unsafe NLI_SqlBinary* AllocSqlBinary(NLI_SqlBinary* b) {
        System.Data.SqlTypes.SqlBinary d;
        d = default(System.Data.SqlTypes.SqlBinary);
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// The ValueType parameter already refers to a boxed value, so the cast creates no new box; the
    /// handle refers to the very box the caller passed in.
    /// </summary>
    internal static unsafe NLI_SqlBinary* AllocSqlBinaryFrom(NLI_SqlBinary* b, System.ValueType sqlBinary) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)sqlBinary);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes a default SqlDateTime, whose IsNull is true, and stores a handle to the box.
    /// </summary>
    internal static unsafe NLI_SqlDateTime* AllocSqlDateTime(NLI_SqlDateTime* b) {
        System.Data.SqlTypes.SqlDateTime d;
        d = default(System.Data.SqlTypes.SqlDateTime);
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a DataRow owned by some DataTable; the row stays reachable through the
    /// handle even if the table drops other references to it.
    /// </summary>
    internal static unsafe NLI_DataRow* AllocDataRow(NLI_DataRow* b, System.Data.DataRow g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Sets column i of the row to a boxed bool; an index outside the row's column range throws
    /// IndexOutOfRangeException from SetValue before the row is touched.
    /// </summary>
    internal static unsafe void SetDataRowItemBool(NLI_DataRow* b, int i, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool val) {
        // DataRow.ItemArray returns a new array, so writing into it changes nothing until the
        // array is assigned back below.
        object[] d = GetDataRow((ey*)b).ItemArray;
        d.SetValue((object)val, i);
        // Assigning ItemArray writes every column, not just column i, and the column's type
        // conversion throws ArgumentException if the boxed value does not fit it.
        GetDataRow((ey*)b).ItemArray = d;
    }

    /// <summary>
    /// Same read-modify-write sequence as SetDataRowItemBool, storing a boxed int at index i.
    /// </summary>
    internal static unsafe void SetDataRowItemInt(NLI_DataRow* b, int i, int val) {
        object[] d = GetDataRow((ey*)b).ItemArray;
        d.SetValue((object)val, i);
        GetDataRow((ey*)b).ItemArray = d;
    }

    /// <summary>
    /// Same steps and result as SetDataRowItemInt for the same arguments.
    /// </summary>
    internal static unsafe void SetDataRowItemIntAlt(NLI_DataRow* b, int i, int val) {
        object[] d = GetDataRow((ey*)b).ItemArray;
        d.SetValue((object)val, i);
        GetDataRow((ey*)b).ItemArray = d;
    }

    /// <summary>
    /// Same read-modify-write sequence, storing a boxed double; a column typed as int rejects it
    /// during the ItemArray assignment.
    /// </summary>
    internal static unsafe void SetDataRowItemDouble(NLI_DataRow* b, int i, double val) {
        object[] d = GetDataRow((ey*)b).ItemArray;
        d.SetValue((object)val, i);
        GetDataRow((ey*)b).ItemArray = d;
    }

    /// <summary>
    /// Stores a handle to a table's row collection; the collection is live, so its Count follows
    /// rows added to or removed from the table later.
    /// </summary>
    internal static unsafe NLI_DataRowCollection* AllocDataRowCollection(NLI_DataRowCollection* b, System.Data.DataRowCollection g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the current number of rows in the collection held by the slot.
    /// </summary>
    internal static unsafe int GetDataRowCount(NLI_DataRowCollection* b) {
        return GetDataRowCollection((ex*)b).Count;
    }

    /// <summary>
    /// Creates an unnamed DataColumn not yet attached to any table; DataTable assigns it a default
    /// name when it is added.
    /// </summary>
    internal static unsafe NLI_DataColumn* AllocDataColumn(NLI_DataColumn* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.DataColumn());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to an existing column instance rather than a copy.
    /// </summary>
    internal static unsafe NLI_DataColumn* AllocDataColumnFrom(NLI_DataColumn* b, System.Data.DataColumn g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Copies the null-terminated native characters into a managed string and uses it as the new
    /// column's name.
    /// </summary>
    internal static unsafe NLI_DataColumn* AllocNamedDataColumn(NLI_DataColumn* b, char* sName) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.DataColumn(new string(sName)));
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a table's live column collection.
    /// </summary>
    internal static unsafe NLI_DataColumnCollection* AllocDataColumnCollection(NLI_DataColumnCollection* b, System.Data.DataColumnCollection g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the number of columns currently in the collection.
    /// </summary>
    internal static unsafe int GetDataColumnCount(NLI_DataColumnCollection* b) {
        return GetDataColumnCollection((ev*)b).Count;
    }

    /// <summary>
    /// Creates an unnamed DataTable and stores its handle in the slot.
    /// </summary>
    internal static unsafe NLI_DataTable* AllocDataTable(NLI_DataTable* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.DataTable());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to an existing table; edits made through the slot are visible to every other
    /// holder of it.
    /// </summary>
    internal static unsafe NLI_DataTable* AllocDataTableFrom(NLI_DataTable* b, System.Data.DataTable g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Creates a DataTable whose TableName is the copied native string.
    /// </summary>
    internal static unsafe NLI_DataTable* AllocNamedDataTable(NLI_DataTable* b, char* sName) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.DataTable(new string(sName)));
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Creates an empty DataSet and stores its handle; it can be released later through
    /// ReleaseDataSetHandle.
    /// </summary>
    internal static unsafe NLI_DataSet* AllocDataSet(NLI_DataSet* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.DataSet());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a fresh plain object.
    /// </summary>
    internal static unsafe NLI_Object* AllocObject(NLI_Object* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc(new object());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to any object; a boxed value stays as that box, so reading it back yields a
    /// copy of the value that was passed.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFrom(NLI_Object* b, object g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc(g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Copies the native string into a managed string and stores a handle to it.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromString(NLI_Object* b, ATL.cc* s) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new string(GetStringBuffer((ATL.oh*)s)));
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes the int into a new object and stores a handle to that box.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromInt(NLI_Object* b, int i) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)i);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Same result as AllocObjectFromInt: the length is boxed as a plain int.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromLength(NLI_Object* b, int L) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)L);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Boxes the double and stores a handle to that box.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromDouble(NLI_Object* b, double d) {
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)d);
        *(long*)b = (long)g.ToPointer();
        return b;
    }

    /// <summary>
    /// Here d is the slot and b the value, the reverse of the other Alloc methods; the bool arrives
    /// as a single byte.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromBool(NLI_Object* d, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool b) {
        System.IntPtr g = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)b);
        *(long*)d = (long)g.ToPointer();
        return d;
    }

    /// <summary>
    /// Stores the enum as a boxed int, so the target's GetType is Int32 rather than the enum type,
    /// and reading it back needs an int unbox.
    /// </summary>
    internal static unsafe NLI_Object* AllocObjectFromDbType(NLI_Object* b, SqlDbTypeEnum t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)(int)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Measures how many bytes BinaryFormatter produces for the object in the slot; the stream is
    /// used only for counting and then dropped.
    /// </summary>
    internal static unsafe int GetSerializedSize(NLI_Object* b) {
        System.IO.MemoryStream d = new System.IO.MemoryStream();
        // BinaryFormatter throws SerializationException for a type not marked serializable, so the
        // method fails for such objects instead of returning a size.
        new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize((System.IO.Stream)d, GetObjectValueAlt((er*)b));
        // ToArray copies the written bytes, so its Length equals the stream's final size.
        return d.ToArray().Length;
    }

    /// <summary>
    /// Creates an OleDbParameter with no name or value and stores its handle.
    /// </summary>
    internal static unsafe NLI_OleDbParameter* AllocOleDbParameter(NLI_OleDbParameter* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.OleDb.OleDbParameter());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to an existing parameter, shared with whatever collection already holds it.
    /// </summary>
    internal static unsafe NLI_OleDbParameter* AllocOleDbParameterFrom(NLI_OleDbParameter* b, System.Data.OleDb.OleDbParameter g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a command's live parameter collection.
    /// </summary>
    internal static unsafe NLI_OleDbParameterCollection* AllocOleDbParameterCollection(NLI_OleDbParameterCollection* b, System.Data.OleDb.OleDbParameterCollection g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns how many parameters the collection currently holds.
    /// </summary>
    internal static unsafe int GetOleDbParameterCount(NLI_OleDbParameterCollection* b) {
        return GetOleDbParameterCollection((ep*)b).Count;
    }

    /// <summary>
    /// Removes every parameter from the collection; parameter slots allocated earlier still hold
    /// their own handles to the removed objects.
    /// </summary>
    internal static unsafe void ClearOleDbParameters(NLI_OleDbParameterCollection* b) {
        GetOleDbParameterCollection((ep*)b).Clear();
    }

    /// <summary>
    /// Stores a handle to a SqlTransaction that was started elsewhere.
    /// </summary>
    internal static unsafe NLI_SqlTransaction* AllocSqlTransaction(NLI_SqlTransaction* b, System.Data.SqlClient.SqlTransaction t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Commits the transaction; SqlTransaction throws InvalidOperationException if it was already
    /// committed or rolled back.
    /// </summary>
    internal static unsafe void CommitSqlTransaction(NLI_SqlTransaction* b) {
        GetSqlTransaction((eo*)b).Commit();
    }

    /// <summary>
    /// Rolls back the transaction; the same rule applies, so a transaction that is already finished
    /// throws.
    /// </summary>
    internal static unsafe void RollbackSqlTransaction(NLI_SqlTransaction* b) {
        GetSqlTransaction((eo*)b).Rollback();
    }

    /// <summary>
    /// Opens the SqlConnection in the slot; Open throws InvalidOperationException when the
    /// connection is already open.
    /// </summary>
    internal static unsafe void OpenSqlConnection(NLI_SqlConnection* b) {
        GetSqlConnection((en*)b).Open();
    }

    /// <summary>
    /// Closes the connection; with pooling the physical connection goes back to the pool, and
    /// closing an already closed connection does nothing.
    /// </summary>
    internal static unsafe void CloseSqlConnection(NLI_SqlConnection* b) {
        GetSqlConnection((en*)b).Close();
    }

    /// <summary>
    /// Clears the connection pool that matches this connection's connection string, so pooled
    /// physical connections are discarded instead of reused.
    /// </summary>
    internal static unsafe void ClearSqlConnectionPool(NLI_SqlConnection* b) {
        GetSqlConnection((en*)b);
        // SqlConnection.ClearPool is static and uses the given instance only to identify which
        // pool to clear.
        System.Data.SqlClient.SqlConnection.ClearPool(GetSqlConnectionForPool((en*)b));
    }

    /// <summary>
    /// Starts a transaction on the connection in b and returns it in a newly allocated eight-byte
    /// slot, using the same allocate, flag and finally pattern as GetObjectType.
    /// </summary>
    internal static unsafe NLI_SqlTransaction* BeginSqlTransaction(NLI_SqlConnection* b) {
        NLI_SqlTransaction* d = (NLI_SqlTransaction*)AllocateNew(8ul);
        bool p = false;
        try {
            // A failed native allocation returns null before the connection is touched, so no
            // transaction is started.
            if (d == null) {
                p = true;
                return null;
            }
            System.Data.SqlClient.SqlConnection n = GetSqlConnection((en*)b);
            string h = "";
            // The connection must be open, otherwise BeginTransaction throws, the flag stays false
            // and the finally block frees d.
            System.IntPtr i = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)n.BeginTransaction(h));
            *(long*)d = (long)i.ToPointer();
            p = true;
            return d;
        } finally {
            if (!p) {
                delete((void*)d, 8ul);
            }
        }
    }

    /// <summary>
    /// Sets how many rows the bulk copy sends per batch; 0 sends everything as one batch, and a
    /// negative value makes the setter throw ArgumentOutOfRangeException.
    /// </summary>
    internal static unsafe void SetBulkCopyBatchSize(NLI_SqlBulkCopy* b, int rows) {
        GetSqlBulkCopy((el*)b).BatchSize = rows;
    }

    /// <summary>
    /// Stores a handle to a reader; the reader keeps its connection busy until it is closed through
    /// CloseSqlReader.
    /// </summary>
    internal static unsafe NLI_SqlDataReader* AllocSqlDataReader(NLI_SqlDataReader* b, System.Data.SqlClient.SqlDataReader r) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)r);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the column count of the current result set.
    /// </summary>
    internal static unsafe int GetSqlFieldCount(NLI_SqlDataReader* b) {
        return GetSqlDataReader((ek*)b).FieldCount;
    }

    /// <summary>
    /// Reports whether the result set has at least one row, without moving the reader's position.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool SqlReaderHasRows(NLI_SqlDataReader* b) {
        return GetSqlDataReader((ek*)b).HasRows;
    }

    /// <summary>
    /// Closes the reader and frees its connection for other commands; the handle stays valid and
    /// still has to be released.
    /// </summary>
    internal static unsafe void CloseSqlReader(NLI_SqlDataReader* b) {
        GetSqlDataReader((ek*)b).Close();
    }

    /// <summary>
    /// Moves to the next row and returns false once the rows are exhausted; the first call
    /// positions the reader on row one.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool ReadSqlRow(NLI_SqlDataReader* b) {
        return GetSqlDataReader((ek*)b).Read();
    }

    /// <summary>
    /// Callers check this before the typed getters below, since those throw SqlNullValueException
    /// when the column holds NULL.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsSqlDbNull(NLI_SqlDataReader* b, int i) {
        return GetSqlDataReader((ek*)b).IsDBNull(i);
    }

    /// <summary>
    /// Reads column i of the current row as bool; a non-bit column throws InvalidCastException.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool GetSqlBoolean(NLI_SqlDataReader* b, int i) {
        return GetSqlDataReader((ek*)b).GetBoolean(i);
    }

    /// <summary>
    /// GetInt64 requires the column to hold a 64-bit integer; other column types throw
    /// InvalidCastException before the checked narrowing is reached.
    /// </summary>
    internal static unsafe int GetSqlInt64(NLI_SqlDataReader* b, int i) {
        // The checked cast throws OverflowException when the value lies outside the 32-bit
        // integer range, for example 4,294,967,297 (2^32 + 1) or 2,147,483,648.
        return checked((int)GetSqlDataReader((ek*)b).GetInt64(i));
    }

    /// <summary>
    /// Reads column i as a 32-bit int; there is no conversion, so a bigint column throws
    /// InvalidCastException.
    /// </summary>
    internal static unsafe int GetSqlInt32(NLI_SqlDataReader* b, int i) {
        return GetSqlDataReader((ek*)b).GetInt32(i);
    }

    /// <summary>
    /// Reads column i as double; the column must already be a float value.
    /// </summary>
    internal static unsafe double GetSqlDouble(NLI_SqlDataReader* b, int i) {
        return GetSqlDataReader((ek*)b).GetDouble(i);
    }

    /// <summary>
    /// Stores a handle to an existing SqlParameter.
    /// </summary>
    internal static unsafe NLI_SqlParameter* AllocSqlParameterFrom(NLI_SqlParameter* b, System.Data.SqlClient.SqlParameter g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Creates an empty SqlParameter and stores its handle.
    /// </summary>
    internal static unsafe NLI_SqlParameter* AllocSqlParameter(NLI_SqlParameter* b) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)new System.Data.SqlClient.SqlParameter());
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Stores a handle to a command's live parameter collection.
    /// </summary>
    internal static unsafe NLI_SqlParameterCollection* AllocSqlParameterCollection(NLI_SqlParameterCollection* b, System.Data.SqlClient.SqlParameterCollection g) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)g);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Runs the command in b as a reader and returns that reader in a new eight-byte slot; the
    /// caller owns the slot and must close and release the reader.
    /// </summary>
    internal static unsafe NLI_SqlDataReader* ExecuteSqlReader(NLI_SqlCommand* b) {
        NLI_SqlDataReader* d = (NLI_SqlDataReader*)AllocateNew(8ul);
        bool i = false;
        try {
            if (d == null) {
                i = true;
                return null;
            }
            // ExecuteReader throws SqlException on server errors and InvalidOperationException
            // when the connection is not open; either way the flag stays false and d is freed.
            System.IntPtr h = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)GetSqlCommand((eh*)b).ExecuteReader());
            *(long*)d = (long)h.ToPointer();
            i = true;
            return d;
        } finally {
            if (!i) {
                delete((void*)d, 8ul);
            }
        }
    }

    /// <summary>
    /// Returns the number of rows affected by INSERT, UPDATE and DELETE, and -1 for other
    /// statements.
    /// </summary>
    internal static unsafe int ExecuteSqlNonQuery(NLI_SqlCommand* b) {
        return GetSqlCommand((eh*)b).ExecuteNonQuery();
    }

    /// <summary>
    /// Reads the eight-byte slot as a GCHandle value and returns its target cast to SqlCommand;
    /// every other Get method below uses the same three steps with a different cast.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlCommand GetSqlCommand(eh* b) {
        nint d = new System.IntPtr(*(long*)b);
        // Converting a zero value, which is what a released slot holds, throws
        // InvalidOperationException, so using a slot after its Release fails here.
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        // The cast throws InvalidCastException if the handle was made for a different type of
        // object.
        return (System.Data.SqlClient.SqlCommand)g.Target;
    }

    /// <summary>
    /// Frees the handle and writes zero into the slot; every Release method below follows the same
    /// two steps.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlCommandHandle(eh* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        // After Free the handle no longer keeps the command alive, so it can be collected once
        // nothing else refers to it.
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Writes a new handle into the slot without freeing any handle already stored there, so a
    /// filled slot should be released before it is set again.
    /// </summary>
    internal static unsafe eh* SetSqlCommandHandle(eh* b, System.Data.SqlClient.SqlCommand t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the parameter collection held by the slot through the same read and cast steps as
    /// GetSqlCommand.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlParameterCollection GetSqlParameterCollection(ei* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlParameterCollection)g.Target;
    }

    /// <summary>
    /// Releasing twice fails: the first call leaves zero in the slot, and converting zero throws on
    /// the second call.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseSqlParameterCollectionHandle(ei* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Allocates a handle for the collection and overwrites the slot.
    /// </summary>
    internal static unsafe ei* SetSqlParameterCollectionHandle(ei* b, System.Data.SqlClient.SqlParameterCollection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Frees the parameter's handle and zeroes the slot; the parameter itself stays in any
    /// collection that holds it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlParameterHandle(ej* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the SqlParameter in the slot.
    /// </summary>
    internal static unsafe ej* SetSqlParameterHandle(ej* b, System.Data.SqlClient.SqlParameter t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the reader held by the slot; ReadSqlRow, IsSqlDbNull and the typed getters above all
    /// go through here.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlDataReader GetSqlDataReader(ek* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlDataReader)g.Target;
    }

    /// <summary>
    /// Frees the reader's handle only; closing the reader is a separate step through
    /// CloseSqlReader.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlDataReaderHandle(ek* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the reader in the slot.
    /// </summary>
    internal static unsafe ek* SetSqlDataReaderHandle(ek* b, System.Data.SqlClient.SqlDataReader t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the SqlBulkCopy held by the slot; SetBulkCopyBatchSize reads it through here.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlBulkCopy GetSqlBulkCopy(el* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlBulkCopy)g.Target;
    }

    /// <summary>
    /// Frees the bulk copy handle and zeroes the slot without closing the bulk copy.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlBulkCopyHandle(el* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the bulk copy in the slot.
    /// </summary>
    internal static unsafe el* SetSqlBulkCopyHandle(el* b, System.Data.SqlClient.SqlBulkCopy t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the connection held by the slot for Open, Close and BeginSqlTransaction.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlConnection GetSqlConnection(en* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlConnection)g.Target;
    }

    /// <summary>
    /// Reads the same slot in the same way as GetSqlConnection; ClearSqlConnectionPool uses it to
    /// pass the instance to ClearPool.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlConnection GetSqlConnectionForPool(en* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlConnection)g.Target;
    }

    /// <summary>
    /// Frees the connection's handle without closing the connection; an open connection stays open
    /// until it is closed or collected.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlConnectionHandle(en* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the connection in the slot.
    /// </summary>
    internal static unsafe en* SetSqlConnectionHandle(en* b, System.Data.SqlClient.SqlConnection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the transaction held by the slot, used by CommitSqlTransaction and
    /// RollbackSqlTransaction.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlTransaction GetSqlTransaction(eo* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlTransaction)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetSqlTransaction, giving the same instance for the same slot.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.SqlClient.SqlTransaction GetSqlTransactionAlt(eo* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.SqlClient.SqlTransaction)g.Target;
    }

    /// <summary>
    /// Frees the transaction handle and zeroes the slot; a transaction that was never committed
    /// stays pending on its connection.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlTransactionHandle(eo* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the transaction in the slot.
    /// </summary>
    internal static unsafe eo* SetSqlTransactionHandle(eo* b, System.Data.SqlClient.SqlTransaction t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the OLE DB parameter collection held by the slot, used by the count and clear
    /// wrappers.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbParameterCollection GetOleDbParameterCollection(ep* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbParameterCollection)g.Target;
    }

    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseOleDbParameterCollectionHandle(ep* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the OLE DB parameter collection.
    /// </summary>
    internal static unsafe ep* SetOleDbParameterCollectionHandle(ep* b, System.Data.OleDb.OleDbParameterCollection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the OLE DB parameter held by the slot.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbParameter GetOleDbParameter(eq* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbParameter)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetOleDbParameter.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbParameter GetOleDbParameterAlt(eq* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbParameter)g.Target;
    }

    /// <summary>
    /// Changes the object behind the existing handle instead of allocating a new one, so the slot
    /// value stays the same and other copies of it see the new parameter.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe eq* RetargetOleDbParameterHandle(eq* b, System.Data.OleDb.OleDbParameter t) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        // Setting Target on a freed or zero handle throws InvalidOperationException, so the slot
        // must still hold a live handle.
        g.Target = (object)t;
        return b;
    }

    /// <summary>
    /// Frees the parameter handle and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseOleDbParameterHandle(eq* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the given parameter.
    /// </summary>
    internal static unsafe eq* SetOleDbParameterHandle(eq* b, System.Data.OleDb.OleDbParameter t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Allocates a real handle whose target is null, so the slot is non-zero and can later be
    /// filled through RetargetOleDbParameterHandle.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe eq* SetNullOleDbParameterHandle(eq* b) {
        // GCHandle.Alloc accepts null, and GetOleDbParameter on this slot then returns null rather
        // than throwing.
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)null);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the slot's target without a cast, whatever its type, or null for a handle made from
    /// null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe object GetObjectValue(er* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return g.Target;
    }

    /// <summary>
    /// Same result as GetObjectValue; GetSerializedSize reads the object through it.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe object GetObjectValueAlt(er* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return g.Target;
    }

    /// <summary>
    /// Frees an object handle and zeroes the slot; boxed values held this way become collectable.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseObjectHandle(er* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a handle to any object, boxing nothing further because the argument is already an
    /// object reference.
    /// </summary>
    internal static unsafe er* SetObjectHandle(er* b, object t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc(t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Frees the DataSet handle and zeroes the slot; the data set's tables are not cleared.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseDataSetHandle(es* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the DataSet in the slot.
    /// </summary>
    internal static unsafe es* SetDataSetHandle(es* b, System.Data.DataSet t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed struct as ValueType without checking which SqlTypes struct it is; callers
    /// unbox it to the expected type.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlDoubleValue(et* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    /// <summary>
    /// Frees the handle to the boxed value and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlDoubleHandle(et* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a handle to the caller's box itself, so no copy of the value is made here.
    /// </summary>
    internal static unsafe et* SetSqlDoubleHandle(et* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the DataTable held by the slot.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataTable GetDataTable(eu* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataTable)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetDataTable.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataTable GetDataTableAlt(eu* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataTable)g.Target;
    }

    /// <summary>
    /// Frees the table's handle and zeroes the slot; rows and columns reached through other slots
    /// stay valid while those slots hold handles.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseDataTableHandle(eu* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the table in the slot.
    /// </summary>
    internal static unsafe eu* SetDataTableHandle(eu* b, System.Data.DataTable t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the column collection that GetDataColumnCount reads.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataColumnCollection GetDataColumnCollection(ev* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataColumnCollection)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseDataColumnCollectionHandle(ev* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the column collection.
    /// </summary>
    internal static unsafe ev* SetDataColumnCollectionHandle(ev* b, System.Data.DataColumnCollection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the DataColumn held by the slot.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataColumn GetDataColumn(ew* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataColumn)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetDataColumn.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataColumn GetDataColumnAlt(ew* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataColumn)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseDataColumnHandle(ew* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the column.
    /// </summary>
    internal static unsafe ew* SetDataColumnHandle(ew* b, System.Data.DataColumn t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the row collection that GetDataRowCount reads.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataRowCollection GetDataRowCollection(ex* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataRowCollection)g.Target;
    }

    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseDataRowCollectionHandle(ex* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the row collection.
    /// </summary>
    internal static unsafe ex* SetDataRowCollectionHandle(ex* b, System.Data.DataRowCollection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the DataRow used by the SetDataRowItem methods, which call it twice per write.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataRow GetDataRow(ey* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataRow)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetDataRow.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.DataRow GetDataRowAlt(ey* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.DataRow)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseDataRowHandle(ey* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the row.
    /// </summary>
    internal static unsafe ey* SetDataRowHandle(ey* b, System.Data.DataRow t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed value unchanged as ValueType; its actual struct type is whatever was
    /// stored.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlDateTimeValue(ez* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlDateTimeValueAlt(ez* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseSqlDateTimeHandle(ez* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a handle to the given box; a default SqlDateTime stored through AllocSqlDateTime
    /// reports IsNull.
    /// </summary>
    internal static unsafe ez* SetSqlDateTimeHandle(ez* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed binary value as ValueType.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlBinaryValue(fa* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetSqlBinaryValue.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlBinaryValueAlt(fa* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlBinaryHandle(fa* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a handle to the caller's box of a binary value.
    /// </summary>
    internal static unsafe fa* SetSqlBinaryHandle(fa* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed guid value as ValueType.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlGuidValue(fb* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlGuidValueAlt(fb* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlGuidHandle(fb* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a handle to the caller's boxed guid value.
    /// </summary>
    internal static unsafe fb* SetSqlGuidHandle(fb* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed string value as ValueType.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlStringValue(fc* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlStringValueAlt(fc* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    /// <summary>
    /// Points the existing handle at a new boxed value, keeping the slot value unchanged; because
    /// boxed structs can't be edited in place, this is how a new value replaces the stored one.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe fc* RetargetSqlStringHandle(fc* b, System.ValueType t) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        // The new box replaces the old target; the old box becomes collectable if nothing else
        // refers to it.
        g.Target = (object)t;
        return b;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlStringHandle(fc* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the caller's boxed string value.
    /// </summary>
    internal static unsafe fc* SetSqlStringHandle(fc* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed boolean value as ValueType.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlBooleanValue(fd* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlBooleanHandle(fd* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the boxed boolean value.
    /// </summary>
    internal static unsafe fd* SetSqlBooleanHandle(fd* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the boxed int value; GetObjectType calls GetType on the result.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.ValueType GetSqlIntValue(fe* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.ValueType)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseSqlIntHandle(fe* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the boxed int value.
    /// </summary>
    internal static unsafe fe* SetSqlIntHandle(fe* b, System.ValueType t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the OLE DB reader used by the field count, HasRows, IsClosed and RecordsAffected
    /// wrappers.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbDataReader GetOleDbDataReader(ff* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbDataReader)g.Target;
    }

    /// <summary>
    /// Frees the reader's handle only; the reader is not closed here.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseOleDbDataReaderHandle(ff* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the OLE DB reader.
    /// </summary>
    internal static unsafe ff* SetOleDbDataReaderHandle(ff* b, System.Data.OleDb.OleDbDataReader t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the System.Type held by the slot, for example one written by GetObjectType.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Type GetTypeValue(fg* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Type)g.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseTypeHandle(fg* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the Type in the slot.
    /// </summary>
    internal static unsafe fg* SetTypeHandle(fg* b, System.Type t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Frees the adapter's handle and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseOleDbDataAdapterHandle(fh* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the OLE DB data adapter.
    /// </summary>
    internal static unsafe fh* SetOleDbDataAdapterHandle(fh* b, System.Data.OleDb.OleDbDataAdapter t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the OLE DB connection that OpenOleDbConnection opens.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbConnection GetOleDbConnection(fi* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbConnection)g.Target;
    }

    /// <summary>
    /// Same read and cast as GetOleDbConnection.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbConnection GetOleDbConnectionAlt(fi* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbConnection)g.Target;
    }

    /// <summary>
    /// Frees the connection handle without closing it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseOleDbConnectionHandle(fi* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the OLE DB connection.
    /// </summary>
    internal static unsafe fi* SetOleDbConnectionHandle(fi* b, System.Data.OleDb.OleDbConnection t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }

    /// <summary>
    /// Returns the OLE DB command read by the command type getter and setter.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Data.OleDb.OleDbCommand GetOleDbCommand(fj* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        return (System.Data.OleDb.OleDbCommand)g.Target;
    }

    /// <summary>
    /// Frees the command's handle and zeroes the slot, matching the handle made by
    /// AllocOleDbCommand.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseOleDbCommandHandle(fj* b) {
        nint d = new System.IntPtr(*(long*)b);
        System.Runtime.InteropServices.GCHandle g = (System.Runtime.InteropServices.GCHandle)d;
        g.Free();
        *(long*)b = 0L;
    }

    /// <summary>
    /// Stores a new handle to the command without freeing any handle the slot already holds.
    /// </summary>
    internal static unsafe fj* SetOleDbCommandHandle(fj* b, System.Data.OleDb.OleDbCommand t) {
        System.IntPtr d = (nint)System.Runtime.InteropServices.GCHandle.Alloc((object)t);
        *(long*)b = (long)d.ToPointer();
        return b;
    }
}
