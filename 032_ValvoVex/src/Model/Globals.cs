/*
 * Gathers the shared names, table shapes and column rules for the dataset and finding tables, in
 * SQLite terms. The Create...TableStructure methods build empty in-memory DataTables. The
 * Create...DBTableColDefs methods build lists of DatabaseColumnDefinition whose type text comes
 * from ConvertDotNetTypeToSQLiteTYPE. GenerateQueryForTableColDefinition pairs a DataColumn with
 * such a definition to produce one bracketed column clause. ParseHeader splits a header of the
 * form name(type;unit;kind;attribute), using FindMatchingOpenParenPos to find where the final
 * group opens. All string fields are public, static and writable, so one assignment changes a name
 * or path for the whole process.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace ValvoVex.Model
{
    public class Globals
    {
        /// <summary>
        /// Parsed from its fixed text once, when the class is first touched; it is static and not
        /// readonly, so an assignment anywhere changes it for every caller.
        /// </summary>
        public static Guid MAIN_DATASETID = new Guid("BBBE3902-1453-479A-B8C1-9BA6641B75F7");

        public static string DATABASE_NAME_DATASET = "DataSet";

        /// <summary>
        /// Starts empty and this class never assigns it, so it holds a usable value only after some
        /// caller sets it.
        /// </summary>
        public static string DATABASE_CONNECTIONSTRING_DATASET = string.Empty;

        /// <summary>
        /// The same holds for these two paths: they stay empty until a caller sets them.
        /// </summary>
        public static string DATASETCACHE_DEFAULT_PATH = string.Empty;
        public static string DATASETS_DEFAULT_PATH = string.Empty;

        public static string DATABASE_TYPE_SQLITE = "SQLite";
        public static string DATABASE_TYPE_MONGODB = "MongoDB";

        /// <summary>
        /// The Create...TableStructure methods read these names for DataTable.TableName. The
        /// foreign key in CreateFindingContentsDBTableColDefs spells Findings as a literal, so
        /// renaming DATATABLE_NAME_FINDINGS does not move that reference.
        /// </summary>
        public static string DATATABLE_NAME_DATASET = "DataSet";
        public static string DATATABLE_NAME_DATASETINFO = "DataSetInfo";
        public static string DATATABLE_NAME_DATASOURCE = "DataSource";
        public static string DATATABLE_NAME_FINDINGS = "Findings";
        public static string DATATABLE_NAME_FINDINGCONTENTS = "FindingContents";
        public static string DATATABLE_NAME_CATEGORIES = "Categories";
        public static string DATATABLE_NAME_FINDINGTOCATEGORY = "FindingToCategory";
        public static string VIRTUAL_DATATABLE_NAME_VFINDINGS = "vFindings";
        public static string VIRTUAL_DATATABLE_NAME_VDATASET = "vDataSet";

        /// <summary>
        /// The table builders and column definitions below write column names as literals rather
        /// than reading these constants, so changing a value here renames no column; the two must
        /// be kept in step by hand.
        /// </summary>
        public static string DATATABLE_FIELD_NAME = "Name";
        public static string DATATABLE_FIELD_DATABASETYPE = "DatabaseType";
        public static string DATATABLE_FIELD_DESCRIPTION = "Description";
        public static string DATATABLE_FIELD_TAGS = "Tags";
        public static string DATATABLE_FIELD_CONNECTIONSTRING = "ConnectionString";
        public static string DATATABLE_FIELD_DATASET = "DataSet";
        public static string DATATABLE_FIELD_FINDING = "Finding";
        public static string DATATABLE_FIELD_DATASETID = "DataSetId";
        public static string DATATABLE_FIELD_FINDINGID = "FindingId";
        public static string DATATABLE_FIELD_FILTERCONDITIONS = "FilterConditions";
        public static string DATATABLE_FIELD_FINDINGCONTENTID = "FindingContentId";
        public static string DATATABLE_FIELD_DATASOURCEID = "DataSourceId";
        public static string DATATABLE_FIELD_DISPLAYORDER = "DisplayOrder";
        public static string DATATABLE_FIELD_COLUMNNAME = "ColumnName";
        /// <summary>
        /// Holds the same text as DATATABLE_FIELD_FINDING, but the two are separate fields, so
        /// assigning one leaves the other unchanged.
        /// </summary>
        public static string DATATABLE_FIELD_ALIASES_FINDING = "Finding";
        public static string DATATABLE_FIELD_ALIASES_COUNT = "Count";

        public static string SEARCHTABLE_FILED_NAME = "Name";
        public static string SEARCHTABLE_FILED_OPERATOR = "Operator";
        public static string SEARCHTABLE_FILED_VALUE = "Value";

        public static string QUERYCONDITION_FILED_FIELD = "Field";
        public static string QUERYCONDITION_FILED_OPERATOR = "Operator";
        public static string QUERYCONDITION_FILED_VALUE = "Value";
        public static string QUERYCONDITION_FILED_LOGIC = "Logic";
        public static string QUERYCONDITION_FILED_TYPE = "Type";
        public static string QUERYCONDITION_LOGIC_AND = "AND";
        public static string QUERYCONDITION_LOGIC_OR = "OR";

        /// <summary>
        /// These are the values ParseHeader can produce. A header whose third part is empty or
        /// absent yields Attribute, and one that names no member yields Undefined.
        /// </summary>
        public enum Kind
        {
            Input,
            Metric,
            Attribute,
            CalibratedInput,
            Undefined
        }

        /// <summary>
        /// Builds an empty DataTable whose seven string columns match, by name and order, the
        /// definitions from CreateDataSetDBTableColDefs. TimeStamp is plain text, so its format is
        /// whatever the writer puts in.
        /// </summary>
        public static DataTable CreateDataSetTableStructure()
        {
            DataTable dt = new DataTable() { TableName = DATATABLE_NAME_DATASET };
            dt.Columns.Add(@"DataSetId", typeof(string));
            dt.Columns.Add(@"Name", typeof(string));
            dt.Columns.Add(@"Description", typeof(string));
            dt.Columns.Add(@"Tags", typeof(string));
            dt.Columns.Add(@"DatabaseType", typeof(string));
            dt.Columns.Add(@"ConnectionString", typeof(string));
            dt.Columns.Add(@"TimeStamp", typeof(string));

            return dt;
        }

        /// <summary>
        /// Seven string columns that match CreateDataSetInfoDBTableColDefs in name and order. There
        /// is no id column; in the definitions, Name is the only constrained column.
        /// </summary>
        public static DataTable CreateDataSetInfoTableStructure()
        {
            DataTable datasetinfo = new DataTable() { TableName = DATATABLE_NAME_DATASETINFO };
            datasetinfo.Columns.Add(@"Name", typeof(string));
            datasetinfo.Columns.Add(@"Description", typeof(string));
            datasetinfo.Columns.Add(@"Tags", typeof(string));
            datasetinfo.Columns.Add(@"TimeStamp", typeof(string));
            datasetinfo.Columns.Add(@"Version", typeof(string));
            datasetinfo.Columns.Add(@"FilterConditions", typeof(string));
            datasetinfo.Columns.Add(@"Calibrations", typeof(string));

            return datasetinfo;
        }

        /// <summary>
        /// Observations is the only non-string column; as a long it maps to INTEGER, and the
        /// columns match CreateFindingsDBTableColDefs one for one.
        /// </summary>
        public static DataTable CreateFindingTableStructure()
        {
            DataTable share_finding_db_tablestructure = new DataTable() { TableName = DATATABLE_NAME_FINDINGS };
            share_finding_db_tablestructure.Columns.Add("FindingId", typeof(string));
            share_finding_db_tablestructure.Columns.Add("DataSourceId", typeof(string));
            share_finding_db_tablestructure.Columns.Add("Name", typeof(string));
            share_finding_db_tablestructure.Columns.Add("Observations", typeof(long));
            share_finding_db_tablestructure.Columns.Add("Description", typeof(string));
            share_finding_db_tablestructure.Columns.Add("FilterConditions", typeof(string));
            return share_finding_db_tablestructure;
        }

        /// <summary>
        /// Builds the FindingContents table: identity and naming columns first, then numeric
        /// statistics as double, with Equation and ControlsInfo as text.
        /// </summary>
        public static DataTable CreateFindingContentsTableStructure()
        {
            DataTable finding_fields_db_tablestructure = new DataTable() { TableName = DATATABLE_NAME_FINDINGCONTENTS };
            //FindingContents
            finding_fields_db_tablestructure.Columns.Add("FindingContentId", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("FindingId", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("Name", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("DisplayOrder", typeof(long));
            finding_fields_db_tablestructure.Columns.Add("Method", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("Type", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("ColumnName", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("Kind", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("Value", typeof(double));
            // The twelve columns from Min to StandardError carry exactly the names
            // IsValidFindingContentAttribute accepts, in the same order as
            // GetValidFindingContentAttributes.
            finding_fields_db_tablestructure.Columns.Add("Min", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Max", typeof(double));
            // A name starting with a digit is not a plain SQL identifier.
            // GenerateQueryForTableColDefinition wraps every column name in square brackets, which
            // SQLite accepts for such names.
            finding_fields_db_tablestructure.Columns.Add("25Percent", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("75Percent", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Mean", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Median", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Mode", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("StandardDev", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("CV", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Equation", typeof(string));
            finding_fields_db_tablestructure.Columns.Add("RSquare", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("StandardError", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Pessimistic", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("Optimistic", typeof(double));
            finding_fields_db_tablestructure.Columns.Add("ControlsInfo", typeof(string));

            return finding_fields_db_tablestructure;
        }

        public static DataTable CreateCategoryTableStructure()
        {
            DataTable share_category_db_tablestructure = new DataTable() { TableName = DATATABLE_NAME_CATEGORIES };
            share_category_db_tablestructure.Columns.Add("Column", typeof(string));
            share_category_db_tablestructure.Columns.Add("Type", typeof(string));
            // Order is an SQL keyword, so, like 25Percent, it relies on the bracket quoting when
            // its column clause is generated.
            share_category_db_tablestructure.Columns.Add("Order", typeof(int));

            return share_category_db_tablestructure;
        }

        /// <summary>
        /// Lists the DataSet column definitions in table order. DataSetId is the primary key, Name
        /// is unique and not null, and ConnectionString must not be null. Under the constructor
        /// rule, the key column carries no unique or not-null flag of its own, so its clause gets
        /// only PRIMARY KEY.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateDataSetDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition DataSetIdColDef = new DatabaseColumnDefinition("DataSetId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isPK: true);
            DatabaseColumnDefinition NameColDef = new DatabaseColumnDefinition("Name", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isUnique: true, isNotNull: true);
            DatabaseColumnDefinition DescriptionColDef = new DatabaseColumnDefinition("Description", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition TagsColDef = new DatabaseColumnDefinition("Tags", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition DatabaseTypeColDef = new DatabaseColumnDefinition("DatabaseType", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition ConnectionStringColDef = new DatabaseColumnDefinition("ConnectionString", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isNotNull: true);
            DatabaseColumnDefinition TimeStampColDef = new DatabaseColumnDefinition("TimeStamp", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));

            // Only the columns added to this list reach the definitions.
            tableColDefs.Add(DataSetIdColDef);
            tableColDefs.Add(NameColDef);
            tableColDefs.Add(DescriptionColDef);
            tableColDefs.Add(TagsColDef);
            tableColDefs.Add(DatabaseTypeColDef);
            tableColDefs.Add(ConnectionStringColDef);
            tableColDefs.Add(TimeStampColDef);

            return tableColDefs;
        }

        /// <summary>
        /// No definition here is a primary key; Name, unique and not null, is the only column that
        /// constrains DataSetInfo rows.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateDataSetInfoDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition NameColDef = new DatabaseColumnDefinition("Name", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isUnique: true, isNotNull: true);
            DatabaseColumnDefinition DescriptionColDef = new DatabaseColumnDefinition("Description", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition TagsColDef = new DatabaseColumnDefinition("Tags", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition TimeStampColDef = new DatabaseColumnDefinition("TimeStamp", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition VersionColDef = new DatabaseColumnDefinition("Version", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition FilterConditionsColDef = new DatabaseColumnDefinition("FilterConditions", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition CalibrationsColDef = new DatabaseColumnDefinition("Calibrations", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));

            tableColDefs.Add(NameColDef);
            tableColDefs.Add(DescriptionColDef);
            tableColDefs.Add(TagsColDef);
            tableColDefs.Add(TimeStampColDef);
            tableColDefs.Add(VersionColDef);
            tableColDefs.Add(FilterConditionsColDef);
            tableColDefs.Add(CalibrationsColDef);

            return tableColDefs;
        }

        /// <summary>
        /// Holds a single definition, the DataSourceId primary key.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateDataSourceDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition IdColDef = new DatabaseColumnDefinition("DataSourceId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isPK: true);

            tableColDefs.Add(IdColDef);

            return tableColDefs;
        }

        /// <summary>
        /// Column is the key; Order is defined from typeof(int), so its type text is INTEGER,
        /// matching the int column in CreateCategoryTableStructure.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateCategoryDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition ColumnColDef = new DatabaseColumnDefinition("Column", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isPK: true);
            DatabaseColumnDefinition TypeColDef = new DatabaseColumnDefinition("Type", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition OrderColDef = new DatabaseColumnDefinition("Order", ConvertDotNetTypeToSQLiteTYPE(typeof(int)));

            tableColDefs.Add(ColumnColDef);
            tableColDefs.Add(TypeColDef);
            tableColDefs.Add(OrderColDef);

            return tableColDefs;
        }

        /// <summary>
        /// FindingId is the primary key and Name must not be null. DataSourceId is plain text with
        /// no foreign key, unlike FindingId in FindingContents.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateFindingsDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition FindingIdColDef = new DatabaseColumnDefinition("FindingId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isPK: true);
            DatabaseColumnDefinition DataSourceIdColDef = new DatabaseColumnDefinition("DataSourceId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition NameColDef = new DatabaseColumnDefinition("Name", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isNotNull: true);
            DatabaseColumnDefinition ObservationsColDef = new DatabaseColumnDefinition("Observations", ConvertDotNetTypeToSQLiteTYPE(typeof(long)));
            DatabaseColumnDefinition DescriptionColDef = new DatabaseColumnDefinition("Description", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition FilterConditionsColDef = new DatabaseColumnDefinition("FilterConditions", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));

            tableColDefs.Add(FindingIdColDef);
            tableColDefs.Add(DataSourceIdColDef);
            tableColDefs.Add(NameColDef);
            tableColDefs.Add(ObservationsColDef);
            tableColDefs.Add(DescriptionColDef);
            tableColDefs.Add(FilterConditionsColDef);

            return tableColDefs;
        }


        /// <summary>
        /// Lists the FindingContents column definitions: only FindingContentId is a key, only Name
        /// is required, and every statistic column may be null.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateFindingContentsDBTableColDefs()
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            DatabaseColumnDefinition FindingContentIdColDef = new DatabaseColumnDefinition("FindingContentId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isPK: true);
            // FindingId refers to Findings(FindingId). It must stay a non-key column, because
            // GenerateQueryForTableColDefinition throws when one definition has both a primary key
            // and a foreign key.
            DatabaseColumnDefinition FindingIdColDef = new DatabaseColumnDefinition("FindingId", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), fk: new ForeignKey("Findings", "FindingId"));
            DatabaseColumnDefinition NameColDef = new DatabaseColumnDefinition("Name", ConvertDotNetTypeToSQLiteTYPE(typeof(string)), isNotNull: true);
            DatabaseColumnDefinition DisplayOrderColDef = new DatabaseColumnDefinition("DisplayOrder", ConvertDotNetTypeToSQLiteTYPE(typeof(long)));
            DatabaseColumnDefinition MethodColDef = new DatabaseColumnDefinition("Method", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition TypeColDef = new DatabaseColumnDefinition("Type", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition ColumnNameColDef = new DatabaseColumnDefinition("ColumnName", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition ValueColDef = new DatabaseColumnDefinition("Value", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition MinColDef = new DatabaseColumnDefinition("Min", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition MaxColDef = new DatabaseColumnDefinition("Max", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition Percent25ColDef = new DatabaseColumnDefinition("25Percent", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition Percent75ColDef = new DatabaseColumnDefinition("75Percent", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition MeanColDef = new DatabaseColumnDefinition("Mean", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition MedianColDef = new DatabaseColumnDefinition("Median", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition ModeColDef = new DatabaseColumnDefinition("Mode", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition StandardDevColDef = new DatabaseColumnDefinition("StandardDev", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition CVColDef = new DatabaseColumnDefinition("CV", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition EquationColDef = new DatabaseColumnDefinition("Equation", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));
            DatabaseColumnDefinition RSquareColDef = new DatabaseColumnDefinition("RSquare", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition StandardErrorColDef = new DatabaseColumnDefinition("StandardError", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition PessimisticColDef = new DatabaseColumnDefinition("Pessimistic", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition OptimisticColDef = new DatabaseColumnDefinition("Optimistic", ConvertDotNetTypeToSQLiteTYPE(typeof(double)));
            DatabaseColumnDefinition ControlsInfoColDef = new DatabaseColumnDefinition("ControlsInfo", ConvertDotNetTypeToSQLiteTYPE(typeof(string)));

            tableColDefs.Add(FindingContentIdColDef);
            tableColDefs.Add(FindingIdColDef);
            tableColDefs.Add(NameColDef);
            tableColDefs.Add(DisplayOrderColDef);
            tableColDefs.Add(MethodColDef);
            tableColDefs.Add(TypeColDef);
            tableColDefs.Add(ColumnNameColDef);
            tableColDefs.Add(ValueColDef);
            tableColDefs.Add(MinColDef);
            tableColDefs.Add(MaxColDef);
            tableColDefs.Add(Percent25ColDef);
            tableColDefs.Add(Percent75ColDef);
            tableColDefs.Add(MeanColDef);
            tableColDefs.Add(MedianColDef);
            tableColDefs.Add(ModeColDef);
            tableColDefs.Add(StandardDevColDef);
            tableColDefs.Add(CVColDef);
            tableColDefs.Add(EquationColDef);
            tableColDefs.Add(RSquareColDef);
            tableColDefs.Add(StandardErrorColDef);
            tableColDefs.Add(PessimisticColDef);
            tableColDefs.Add(OptimisticColDef);
            tableColDefs.Add(ControlsInfoColDef);

            return tableColDefs;
        }

        /// <summary>
        /// Builds definitions from an existing table's columns, in that table's order. Each keeps
        /// its name and takes its type text from its DataType, and only a column named exactly
        /// FindingId becomes the primary key. For a table with FindingId as string and Weight as
        /// double, the result is FindingId TEXT as key and Weight REAL. A null table throws when
        /// its Columns are read.
        /// </summary>
        public static List<DatabaseColumnDefinition> CreateFindingToCategoryDBTableColDefs(DataTable findingToCategoryTable)
        {
            List<DatabaseColumnDefinition> tableColDefs = new List<DatabaseColumnDefinition>();
            foreach (DataColumn col in findingToCategoryTable.Columns)
            {
                var idIsPK = false;
                // The comparison is case-sensitive, so a column named findingid is not made the
                // key.
                if (col.ColumnName == "FindingId")
                {
                    idIsPK = true;
                }
                // A DataType that ConvertDotNetTypeToSQLiteTYPE does not map, such as decimal,
                // leaves Type null here.
                var colDef = new DatabaseColumnDefinition(col.ColumnName, ConvertDotNetTypeToSQLiteTYPE(col.DataType), isPK: idIsPK);
                tableColDefs.Add(colDef);
            }

            return tableColDefs;
        }

        /// <summary>
        /// Produces one column clause whose name always comes from the DataColumn, in brackets.
        /// Without a definition, the type comes from the column's DataType. With one, it comes from
        /// colDef.Type, followed by constraints in the order PRIMARY KEY, NOT NULL, Unique,
        /// REFERENCES. For a string Name column with the DataSet definition, the result is [Name]
        /// TEXT NOT NULL Unique. For Description it is [Description] TEXT with a trailing space,
        /// since the constraint text is empty.
        /// </summary>
        public static string GenerateQueryForTableColDefinition(DataColumn col, DatabaseColumnDefinition colDef)
        {
            if (col == null) return null;

            string sQliteType = ConvertDotNetTypeToSQLiteTYPE(col.DataType);
            // This check runs on the DataColumn's type even when a definition supplies its own, so
            // an unmapped column type yields null either way.
            if ( sQliteType == null ) return null;

            string sqlQry = $@"[{col.ColumnName}] {sQliteType}";
            // With no definition, a double column named Mean gives just [Mean] REAL.
            if ( colDef == null ) return sqlQry;

            var constraints = new List<string>();
            // A definition cannot be both key and reference; this throws before any text is
            // returned.
            if (colDef.IsPK)
            {
                if (colDef.FK != null)
                {
                    // The message uses colDef.Name, which need not equal the DataColumn name used
                    // in the clause.
                    throw new Exception("can't have primary key and foreign key at the same field: " + colDef.Name);
                }
                constraints.Add("PRIMARY KEY");
            }

            if (colDef.IsNotNull)
            {
                constraints.Add("NOT NULL");
            }

            if (colDef.IsUnique)
            {
                // SQLite reads keywords without regard to case, so the mixed-case Unique is
                // accepted.
                constraints.Add("Unique");
            }

            if (colDef.FK != null)
            {
                // The table and column names go in unquoted, so they must be plain identifiers.
                constraints.Add($@"REFERENCES {colDef.FK.TableName} ({colDef.FK.ColumnName})");
            }

            string sReferences = string.Empty;
            if (constraints.Any())
            {
                sReferences = string.Join(" ", constraints.ToArray());
            }

            // The type text here is colDef.Type, not the one computed from the DataColumn; an int
            // column paired with a TEXT definition is written as TEXT.
            sqlQry = $@"[{col.ColumnName}] {colDef.Type} {sReferences}";

            return sqlQry;
        }

        /// <summary>
        /// Maps a .NET type to an SQLite type name. String, DateTime and Guid give TEXT; double
        /// gives REAL; the listed integer types and bool give INTEGER; byte[] gives BLOB. Any other
        /// type, such as float or decimal, and a null type give null, which
        /// GenerateQueryForTableColDefinition passes on as a null clause.
        /// </summary>
        public static string ConvertDotNetTypeToSQLiteTYPE(Type type)
        {
            if (type == null) return null;

            if (type == typeof(string) || type == typeof(DateTime) || type == typeof(Guid))
            {
                return "TEXT";
            }
            if (type == typeof(double))
            {
                return "REAL";
            }
            if (type == typeof(long) || type == typeof(bool) || type == typeof(int) || type == typeof(Int16)
                || type == typeof(Int32) || type == typeof(Int64))
            {
                return "INTEGER";
            }
            if (type == typeof(byte[]))
            {
                return "BLOB";
            }

            return null;
        }

        /// <summary>
        /// Splits a column header into parts through its ref arguments. Text without a closing
        /// parenthesis is all name. Otherwise the name is what precedes the group's opening
        /// parenthesis, and the group holds up to four semicolon-separated parts: value type, unit,
        /// kind and attribute. For "Pressure (double;bar;Metric;Mean)" it gives Pressure, double,
        /// bar, Kind.Metric and Mean.
        /// </summary>
        public static void ParseHeader(string headerString,
                                       ref string propertyName,
                                       ref string valueTypeShortName,
                                       ref string unit,
                                       ref Kind kind,
                                       ref string attribute)
        {
            // Every output is reset first, so an early return leaves empty strings and
            // Kind.Attribute rather than the caller's earlier values.
            propertyName = string.Empty;
            valueTypeShortName = string.Empty;
            unit = string.Empty;
            kind = Kind.Attribute;
            attribute = string.Empty;

            // Only double quotes at the very ends are removed, and this happens before whitespace
            // is trimmed. A quote preceded by a space survives, so a header of space, quote, A,
            // quote keeps both quotes after the Trim below. A null header throws here.
            headerString = headerString.Trim(new Char[] { '"' });

            string source = headerString.Trim();
            // A header such as Batch, with no closing parenthesis, sets only propertyName.
            int last_close_parenthesis_pos = source.LastIndexOf(')');
            if (last_close_parenthesis_pos < 0)
            {
                propertyName = source;  //attribute name
            }
            else
            {
                int matchingOpenParenPos = FindMatchingOpenParenPos(source);
                // A group that opens at position 0, as in (double), or one with no matching open
                // parenthesis ends the parse with every output still at its default.
                if (matchingOpenParenPos <= 0) { return; }

                propertyName = source.Substring(0, matchingOpenParenPos).Trim();
                // Takes the text strictly between the two parentheses, then trims it.
                string propInfo = source.Substring(matchingOpenParenPos + 1, last_close_parenthesis_pos - matchingOpenParenPos - 1).Trim();

                // Split keeps empty parts, so double;;; gives four parts with an empty unit, kind
                // and attribute, and kind becomes Attribute.
                string[] arrProp = propInfo.Split(';');
                // With one or two parts, the kind keeps its reset value, Attribute.
                if (arrProp.Length == 1)
                {
                    valueTypeShortName = arrProp[0].Trim();
                }
                else if (arrProp.Length == 2)
                {
                    valueTypeShortName = arrProp[0].Trim();
                    unit = arrProp[1].Trim();
                }
                else if(arrProp.Length == 3)
                {
                    valueTypeShortName = arrProp[0].Trim();
                    unit = arrProp[1].Trim();

                    string kindStr = arrProp[2].Trim();
                    if (kindStr == string.Empty)
                    {
                        kind = Kind.Attribute;
                    }
                    else
                    {
                        // Enum.TryParse here is case-sensitive, so metric yields Undefined.
                        // Numeric text succeeds: 1 gives Kind.Metric, and even a number outside
                        // the declared members is accepted as that value.
                        if (!Enum.TryParse(kindStr, out kind))
                        {
                            kind = Kind.Undefined;
                        }
                    }
                }
                else if (arrProp.Length == 4)
                {
                    valueTypeShortName = arrProp[0].Trim();
                    unit = arrProp[1].Trim();

                    string kindStr = arrProp[2].Trim();
                    if (kindStr == string.Empty)
                    {
                        kind = Kind.Attribute;
                    }
                    else
                    {
                        if (!Enum.TryParse(kindStr, out kind))
                        {
                            kind = Kind.Undefined;
                        }
                    }

                    attribute = arrProp[3].Trim();
                }
                else
                {
                    // Five or more parts, as in a;b;c;d;e, throw.
                    throw new Exception("Invalid column name!!!");
                }
            }
        }

        /// <summary>
        /// Returns true only for an exact, case-sensitive match with one of the twelve statistic
        /// names that are also FindingContents columns; null, empty and whitespace-only text return
        /// false. This list must be kept equal to GetValidFindingContentAttributes by hand.
        /// </summary>
        public static bool IsValidFindingContentAttribute(string attribute)
        {
            if (string.IsNullOrEmpty(attribute) ||
                string.IsNullOrWhiteSpace(attribute)) return false;

            if (attribute == "Min" ||
                 attribute == "Max" ||
                 attribute == "25Percent" ||
                 attribute == "75Percent" ||
                 attribute == "Mean" ||
                 attribute == "Median" ||
                 attribute == "Mode" ||
                 attribute == "StandardDev" ||
                 attribute == "CV" ||
                 attribute == "Equation" ||
                 attribute == "RSquare" ||
                 attribute == "StandardError") return true;

            return false;
        }

        /// <summary>
        /// Builds a new list on each call, so a caller may change the one it gets without affecting
        /// later calls.
        /// </summary>
        public static List<string> GetValidFindingContentAttributes()
        {
            return new List<string>() {"Min",
                                         "Max",
                                         "25Percent",
                                         "75Percent",
                                         "Mean",
                                         "Median",
                                         "Mode",
                                         "StandardDev",
                                         "CV",
                                         "Equation",
                                         "RSquare",
                                         "StandardError" };
        }

        /// <summary>
        /// Finds the parenthesis that opens the group closed by the last character of source; that
        /// character is assumed to be a closing parenthesis and is not checked. It walks left from
        /// the second-to-last character, adding one for each closing and subtracting one for each
        /// opening parenthesis, and stops when the count reaches zero. For A(b(c)) the count goes
        /// to 2 at the inner closing parenthesis, back to 1 at the inner opening one, and to 0 at
        /// position 1, which is returned. Null, empty or unmatched text returns -1.
        /// </summary>
        public static int FindMatchingOpenParenPos(string source)
        {
            if (string.IsNullOrEmpty(source)) { return -1; }

            int to_be_found = 1;
            int sourceIndex = source.Length - 1;
            // Index 0 is still read, because the decrement happens before the read. A
            // one-character source skips the loop and returns -1.
            while (to_be_found > 0 && sourceIndex > 0)
            {
                char tempChar = source[--sourceIndex];

                if (tempChar == '(') { to_be_found--; }
                else if (tempChar == ')') { to_be_found++; }
            }

            // A count above zero means the start was reached before the group closed.
            if (to_be_found > 0) { return -1; }
            else { return sourceIndex; }
        }
    }
}
