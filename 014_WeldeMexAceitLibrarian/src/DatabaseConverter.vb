Option Compare Text

Imports System.IO
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Progress
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Ini
Imports WeldeMex.Aceit.Util.Files
Imports WeldeMex.Aceit.Util.Strings
Imports WeldeMex.Aceit.Librarian.Inflation
Imports WeldeMex.Aceit.Librarian.Methodology
Imports WeldeMex.Aceit.Librarian.Wbs
Imports ADODB

''' <summary>
''' Reads Aceit 7.X database tables and converts them to Librarian 8.0 Objects (i.e. .lib Xml).
''' </summary>
Public Class DatabaseConverter : Implements IDisposable

    ' Filenames of the original Aceit and Ace write conflict files.
    ' Note: If these value are modified then the filenames of the master and other files also need to be changed.
    Private Const AceWriteFile = "ace.wrt"
    Private Const AceitWriteFile = "aceit.wrt"

    ' These values are used to distinguish between system and/or custom databases and decide what database to open.
    Private Const AceDatabase As String = "ace.db"
    Private Const AceitDatabase As String = "aceit.db"
    Private Const CustomDatabase As String = "custom.db"
    Private Const SharedCustomDatabase As String = "sharecus.db"

    ' The ODBC data source name used to connect to the database.
    Private Const DataSourceName As String = "TRI ODBC"

    ''' <summary>
    ''' The prefix length is used to cut the year off the table description, so this text must
    ''' match the stored descriptions exactly.
    ''' </summary>
    Private Const OsdTablePrefix As String = "OSD Inflation Indices for FY"
    ''' <summary>
    ''' {0} receives the fiscal year parsed from an OSD table name.
    ''' </summary>
    Private Const UsgTableString As String = "US Government Indices for FY {0}"

    Public Event MasterProgress As ProgressEventDelegate
    Public Event OuterProgress As ProgressEventDelegate
    Public Event InnerProgress As ProgressEventDelegate

    ''' <summary>
    ''' Fifteen zeros: a custom numeric format that pads CER IDs to 15 digits for sorting.
    ''' </summary>
    Private ReadOnly CerIdNumberFormat As String = New String("0", 15)

    Private mPath As String
    Private mIsSystem As Boolean

    Private mCustomDbConnection As Connection
    Private mAceitConnection As Connection
    Private mAceConnection As Connection

    ' All hard-coded available options should be contained within this inner class.
    Private Class DBA

        ''' <summary>
        ''' Member names are used verbatim as SQL table names through ToString, so renaming a
        ''' member changes the queries.
        ''' </summary>
        Public Enum TABLES
            APPROP
            INDICES
            INFTABLE
            WBS
            CERLIB
            WBSSUBJ
            PHASE
            WBSITEMS
            PARAM                  ' Parameters and Theories.
            CER
            CERDEF
            WBSDEF
        End Enum

        ''' <summary>
        ''' The column enums are passed to Fields() as ordinals, so each member's position must
        ''' match its column's position in the table.
        ''' </summary>
        Public Enum APPROP
            appid
            term
            descriptio
            agency
            baseyear
            currency
            phase
            revisionda
            sourcecode
            sourcedesc
            inftableid
        End Enum

        Public Enum INDICES
            year
            raw
            weighted
            appid
            inftableid
        End Enum

        Public Enum INFTABLE
            inftableid
            descriptio
            yeartype
            fystartmon
            asofdate
        End Enum

        Public Enum WBS
            wbsid
            descriptio
            definition
        End Enum

        Public Enum CERLIB
            cerlibid
            descriptio
            definition
        End Enum

        Public Enum WBSSUBJ
            subjectkwd
            descriptio
        End Enum

        Public Enum PHASE
            phasecode
            descriptio
        End Enum

        Public Enum WBSITEMS
            uniqueid
            itemname
            parentid
            expansioni
            phase
            wbsnumber
            cesnumber
            approp
            cersubject
            defid
            wbsorder
            editwbs
            execcodes
        End Enum

        Public Enum PARAM
            varname
            defid
            descriptio
            fy
            units
            fee
            ga
            overhead
            lrnslope
            theory
            refcost
            rateslope
            pctspent
            pcttime
            peakness
        End Enum

        Public Enum CER
            cerid
            crlibid
            cersubject
            defid
            descriptio
            equation
            fy
            phases
            refcost
            units
            status
            fee
            ga
            overhead
            lrnslope
            rateslope
            theory
            pctspent
            pcttime
            peakness
            riskform
            lowintr
            highintr
            vsimlow
            vsimhigh
            simlow
            simhigh
            sdifflow
            sdiffhigh
            difflow
            diffhigh
        End Enum

    End Class

    Private Enum DatabaseEnum
        Ace
        Aceit
    End Enum

    Private Enum ProgressEventEnum
        Master
        Outer
        Inner
    End Enum

    ''' <summary>
    ''' Creates a new instance of the DatabaseConverter class with the system database configuration type determined by the files found within the specified path.
    ''' </summary>
    ''' <param name="path">A string representing the absolute path to the ACEIT database.</param>
    Public Sub New(ByVal path As String)

        MyClass.New(path, WeldeMex.Aceit.Util.TriState.Default)

    End Sub

    ''' <summary>
    ''' Creates a new instances of the DatabaseConverter class with the specified system database configuration type.
    ''' </summary>
    ''' <param name="path">A string representing the absolute path to the ACEIT database.</param>
    ''' <param name="isSystem">A value that indicates whether the database is a system database (TriState.True) a custom database (TriState.False), or to verify the configuration manually (TriState.Default).  This value is used to define the 'IsSystem' if the database configuration is manually verified.  Upon successful verification of the path and database then this value should be considered true; otherwise, an exception is thrown.</param>
    Public Sub New(ByVal path As String, ByVal isSystem As WeldeMex.Aceit.Util.TriState)

        mPath = path

        ' TriState.True or False is taken as given with no file check. Only Default probes
        ' the path.
        If isSystem = WeldeMex.Aceit.Util.TriState.True Then

            mIsSystem = True

        ElseIf isSystem = WeldeMex.Aceit.Util.TriState.False Then

            mIsSystem = False

        Else

            'Determine if we are dealing with a system or custom database based on the path.
            If Directory.Exists(path) Then

                'Search for a system database within the specified directory.
                If File.Exists(JoinNameAndPath(path, AceDatabase)) Then

                    ' System files are probed before custom ones, so a folder holding both is
                    ' treated as a system database.
                    mIsSystem = True

                ElseIf File.Exists(JoinNameAndPath(path, AceitDatabase)) Then

                    mIsSystem = True

                ElseIf File.Exists(JoinNameAndPath(path, AceWriteFile)) Then

                    mIsSystem = True

                ElseIf File.Exists(JoinNameAndPath(path, AceitWriteFile)) Then

                    mIsSystem = True

                ElseIf File.Exists(JoinNameAndPath(path, CustomDatabase)) Then

                    mIsSystem = False

                ElseIf File.Exists(JoinNameAndPath(path, SharedCustomDatabase)) Then

                    mIsSystem = False

                Else

                    ' Neither a system nor a custom file was found in the folder.
                    Throw New Exception()

                End If

            Else

                'Interpret the filename and check for a match.
                Dim name As String = GetName(path)

                ' A file path is classified by its name alone. Option Compare Text makes these
                ' matches ignore case.
                If name = AceDatabase OrElse name = AceitDatabase Then

                    mIsSystem = True

                ElseIf name = AceWriteFile OrElse name = AceitWriteFile Then

                    mIsSystem = True

                ElseIf name = CustomDatabase OrElse name = SharedCustomDatabase Then

                    mIsSystem = False

                Else

                    Throw New Exception()

                End If

            End If

        End If

    End Sub

    Public ReadOnly Property Path As String

        Get

            Return mPath

        End Get

    End Property

    Public ReadOnly Property IsSystem As Boolean

        Get

            Return mIsSystem

        End Get

    End Property

    ''' <summary>
    ''' Reads all data and returns it as a libarian library object.  This library is not derived from the data in the database; this object and all child objects of this collection must be manually added to the database using the Database class.
    ''' </summary>
    Public Function GetRootLibrary() As Library

        ' Only inflation data is included. Nothing is returned when no inflation tables were
        ' read.
        Dim library As Library = Nothing
        Dim root As New Library(mIsSystem)

        Dim inflationLibraries As InflationLibrary = Me.GetInflationLibrary()

        If Not inflationLibraries Is Nothing Then

            root.Libraries.Add(inflationLibraries)

        End If

        If root.Libraries.Count > 0 Then

            library = root

        End If

        Return library

    End Function

    ''' <summary>
    ''' Reads only inflation-related data and returns it as a library collection.  This library is not derived from the data in the database; these objects and all child objects
    ''' of this collection must be manually added to the database using the Database class.
    ''' </summary>
    Public Function GetInflationLibrary() As InflationLibrary

        Return Me.GetInflationLibrary(Nothing)

    End Function

    ''' <summary>
    ''' Reads only the data matching the specified table names and returns it as a library collection.  All data (i.e. the specific inflation tables) are contained within a parent, container library for organization purposes only.
    ''' </summary>
    ''' <param name="inflationTableNames">Indicates the names of the inflation tables to return any associated data.</param>
    ''' <returns>An InflationLibrary object, or Nothing if no inflation tables were found.</returns>
    ''' <remarks>This library is not derived from the data in the database; these objects and all child objects of this collection must be manually added to the database using the Database class.</remarks>
    Public Function GetInflationLibrary(ByVal ParamArray inflationTableNames() As String) As InflationLibrary

        Dim result As InflationLibrary = Nothing
        Dim library As New InflationLibrary(mIsSystem)
        Dim organization As InflationSetCollection = Me.GetAppropriationSets(inflationTableNames)

        If Not organization Is Nothing AndAlso organization.Count > 0 Then

            ' Estimate the *approximate* number of appropriations within the inflation sets.
            Dim appropriationCountEstimate As Integer = 0

            For Each inflationSet As InflationSet In organization

                If TypeOf inflationSet Is AppropriationSet Then

                    Dim appropriationSet As AppropriationSet = CType(inflationSet, AppropriationSet)
                    appropriationCountEstimate += appropriationSet.Appropriations.Count

                End If

            Next

            If mIsSystem Then

                SetProgressStatus(ProgressEventEnum.Master, "Organizing Appropriations...")
                SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
                SetProgressStatus(ProgressEventEnum.Inner, String.Empty)

                InitiateProgress(ProgressEventEnum.Outer)

                Dim progressLibraryCollection As New LibraryCollection()
                Dim osdParentLibrary As New InflationLibrary("USG", library)
                Dim osdParentLibraryCreated As Boolean

                ' Iterate through each organization set and find the corresponding library thereby creating these libraries on the fly.
                For Each inflationSet As InflationSet In organization

                    If TypeOf inflationSet Is AppropriationSet Then

                        Dim appropriationSet As AppropriationSet = CType(inflationSet, AppropriationSet)

                        ' Remove/rename any deprecated OSD sets from previous years so they are properly sorted at the end (i.e. after the current set).
                        If appropriationSet.Table.StartsWith(OsdTablePrefix) Then

                            ' The year is the text after the prefix. Example: "OSD Inflation
                            ' Indices for FY 2007" gives 2007, and the table is renamed "US
                            ' Government Indices for FY 2007". A suffix that is not a whole
                            ' number within the Short range makes Short.Parse throw.
                            Dim year As Short = Short.Parse(appropriationSet.Table.Substring(OsdTablePrefix.Length))

                            ' A renamed table no longer starts with "OSD", so the agency
                            ' libraries it creates are placed directly under library instead
                            ' of under the USG parent.
                            If year >= 2006 Then

                                appropriationSet.Table = String.Format(UsgTableString, year)

                            End If

                        End If

                        ' sets holds agency -> AppropriationSet and is reset for each table,
                        ' so one agency appearing in two tables gets two sets.
                        ' progressionIndex below has no initializer, so VB keeps its value
                        ' across loop passes. It therefore keeps counting over all tables and
                        ' matches appropriationCountEstimate.
                        Dim sets As New Hashtable

                        ' Now iterate through each appropriation and distribute it accordingly.
                        Dim progressionIndex As Integer

                        For Each appropriation As Appropriation In appropriationSet.Appropriations

                            progressionIndex += 1
                            SetProgression(ProgressEventEnum.Outer, appropriation.Name, appropriationCountEstimate, progressionIndex)

                            Dim agency As String = appropriation.Agency

                            ' An appropriation with no agency is grouped under "OTHER".
                            If agency Is Nothing OrElse agency.Length = 0 Then

                                agency = "OTHER"

                            End If

                            Dim [set] As AppropriationSet = sets(agency)

                            If [set] Is Nothing Then

                                ' Parent libraries are shared by agency name across all
                                ' tables. The first table that introduces an agency decides
                                ' whether its library sits under USG or directly under
                                ' library.
                                Dim parent As InflationLibrary = progressLibraryCollection.Find(agency)

                                If parent Is Nothing Then

                                    ' The USG parent is added to library only once, when the
                                    ' first OSD agency needs it. If no OSD table is present it
                                    ' is never attached.
                                    If mIsSystem AndAlso WeldeMex.Aceit.Util.Strings.StartsWith(appropriationSet.Table, "OSD") Then

                                        ' Create a nested chain of basic libraries.
                                        parent = New InflationLibrary(agency, osdParentLibrary)

                                        If Not osdParentLibraryCreated Then

                                            ' Add the top-level library on the fly only if it's applicable.
                                            library.Libraries.Add(osdParentLibrary)
                                            osdParentLibraryCreated = True

                                        End If

                                        osdParentLibrary.Libraries.Add(parent)

                                    Else

                                        parent = New InflationLibrary(agency, library)
                                        library.Libraries.Add(parent)

                                    End If

                                    progressLibraryCollection.Add(parent)

                                Else

                                    ' The library was created elsewhere (i.e. in this manner) but not yet populated (i.e. no InflationSets).

                                End If

                                [set] = New AppropriationSet()
                                ' Example: agency "ARMY", base year 2010, revision 15 March
                                ' 2010 gives "ARMY BY2010 (revised 15 MAR 10)". The base year
                                ' comes from the first appropriation seen for that agency in
                                ' this table, and later ones join the set whatever their base
                                ' year. The month abbreviation follows the current culture.
                                [set].Name = String.Format("{0} BY{1:0000} (revised {2})", agency, appropriation.BaseYear, appropriationSet.Revision.ToString("dd MMM yy").ToUpper())
                                [set].Description = String.Format("{0} Inflation Rates", agency)
                                [set].Table = appropriationSet.Table
                                [set].Revision = appropriationSet.Revision
                                [set].IsFiscal = appropriationSet.IsFiscal
                                [set].StartMonth = appropriationSet.StartMonth
                                parent.InflationSets.Add([set])
                                sets.Add(agency, [set])

                            Else

                                ' Parent was already created and there exists a set within it.

                            End If

                            [set].Appropriations.Add(appropriation)

                        Next

                    End If

                Next

                FinishProgress(ProgressEventEnum.Outer)

            Else

                ' Custom data is not split by agency. Every set goes into one library named
                ' with the import date and time.
                Dim allInflation As New InflationLibrary(String.Concat("Data imported at ", Now.ToShortDateString, " ", Now.ToShortTimeString), library)
                library.Libraries.Add(allInflation)

                For Each inflationSet As InflationSet In organization

                    allInflation.InflationSets.Add(inflationSet)

                Next

            End If

            result = library

        End If

        Return result

    End Function

    ''' <summary>
    ''' Reads the CER Libraries and returns it as a methodology library object.  This library is not derived from the data in the database; this object and all child objects of this collection must be manually added to the database using the Database class.
    ''' </summary>
    Public Function GetMethodologyLibrary() As MethodologyLibrary

        Return Me.GetMethodologyLibrary(Nothing)

    End Function

    ''' <summary>
    ''' Reads only the data matching the specified cer library names and returns it as a methodology library object.  All data (i.e. the specific CER libraries) are contained within a parent, container library for organization purposes only.  And all determinable library names are stated explicitly.
    ''' </summary>
    ''' <param name="cerLibraryNames">Indicates the names of the CER libraries to return any associated data.</param>
    ''' <returns>A MethodologyLibrary object.</returns>
    ''' <remarks>This library is not derived from the data in the database; this object and all child objects of this collection must be manually added to the database using the Database class.</remarks>
    Public Function GetMethodologyLibrary(ByVal ParamArray cerLibraryNames() As String) As MethodologyLibrary

        Dim library As MethodologyLibrary = Nothing
        Dim root As New MethodologyLibrary(mIsSystem)
        Dim definitions As New DefinitionLibrary()

        ' Add Cer libraries.
        root.Libraries.AddRange(Me.GetCerLibraries(definitions.Definitions, cerLibraryNames))

        If definitions.Definitions.Count > 0 Then

            root.Libraries.Add(definitions)

        End If

        ' Nothing is returned when neither child libraries nor CERs were produced.
        If root.Libraries.Count > 0 OrElse root.Cers.Count > 0 Then

            library = root

        End If

        Return library

    End Function

    ''' <summary>
    ''' Reads the WBS Libraries and returns it as a Wbs library object.  This library is not derived from the data in the database; this object and all child objects of this collection must be manually added to the database using the Database class.
    ''' </summary>
    Public Function GetWbsLibrary() As WbsLibrary

        Return Me.GetWbsLibrary(Nothing)

    End Function

    ''' <summary>
    ''' Reads only the data matching the specified wbs names and returns it as a Wbs library object.  All data (i.e. the specific Wbs's) are contained within a parent, container library for organization purposes only.
    ''' </summary>
    ''' <param name="wbsNames">Indicates the names of the WBS's to return any associated data.</param>
    ''' <returns>A WbsLibrary object.</returns>
    ''' <remarks>This library is not derived from the data in the database; this object and all child objects of this collection must be manually added to the database using the Database class.</remarks>
    Public Function GetWbsLibrary(ByVal ParamArray wbsNames() As String) As WbsLibrary

        Dim library As WbsLibrary = Nothing
        Dim root As New WbsLibrary(mIsSystem)
        Dim definitions As New DefinitionLibrary()

        ' Add expansion libraries.
        root.Libraries.AddRange(Me.GetExpansionLibraries(definitions.Definitions, wbsNames))

        'Add expansion sets.
        root.ExpansionSets.AddRange(Me.GetExpansionSets(definitions.Definitions))

        If definitions.Definitions.Count > 0 Then

            root.Libraries.Add(definitions)

        End If

        ' Nothing is returned when every collection is empty.
        If root.Libraries.Count > 0 OrElse root.ExpansionSets.Count > 0 OrElse root.Expansions.Count > 0 OrElse root.Phases.Count > 0 OrElse root.Subjects.Count > 0 OrElse root.Variables.Count > 0 Then

            library = root

        End If

        Return library

    End Function

    ''' <summary>
    ''' Retrieves all inflation tables which are used to define any related wbs's.
    ''' </summary>
    Public Function GetAppropriationSets() As InflationSetCollection

        Return Me.GetAppropriationSets(Nothing)

    End Function

    ''' <summary>
    ''' Retrieves all inflation tables which are used to define any related wbs's.
    ''' </summary>
    ''' <param name="inflationTableNames">Indicates the names of the inflation tables to return any associated data.</param>
    Public Function GetAppropriationSets(ByVal ParamArray inflationTableNames() As String) As InflationSetCollection

        Dim inflationSets As New InflationSetCollection()

        SetProgressStatus(ProgressEventEnum.Master, "Reading Inflation Tables...")
        SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
        SetProgressStatus(ProgressEventEnum.Inner, String.Empty)
        InitiateProgress(ProgressEventEnum.Outer, String.Empty)

        Dim [set] As Recordset = OpenTableRecordset(DatabaseEnum.Aceit, DBA.TABLES.INFTABLE, inflationTableNames)

        Try

            'Read all inflation tables.
            While Not [set] Is Nothing AndAlso Not [set].EOF

                Dim description As String = Convert.ToString([set].Fields(DBA.INFTABLE.descriptio).Value)

                If Not description.EndsWith("2010") Then

                    ' Skip this record, don't add it to the master collection.
                    [set].MoveNext()
                    Continue While

                End If

                ' AbsolutePosition is 1-based, so progress reaches RecordCount on the last
                ' row.
                SetProgression(ProgressEventEnum.Outer, description, [set].RecordCount, [set].AbsolutePosition)
                InitiateProgress(ProgressEventEnum.Inner, String.Empty)

                'Create a new inflation table.
                Dim appropriations As New AppropriationSet(mIsSystem)

                appropriations.Name = description
                appropriations.Table = description
                appropriations.Description = description
                appropriations.Revision = Convert.ToDateTime([set].Fields(DBA.INFTABLE.asofdate).Value)

                Dim yearType As String = Convert.ToString([set].Fields(DBA.INFTABLE.yeartype).Value)

                ' "T" marks a fiscal-year table, and the match ignores case under Option
                ' Compare Text. Non-fiscal tables leave StartMonth at its default.
                appropriations.IsFiscal = yearType = "T"

                If appropriations.IsFiscal Then

                    ' Only the month of the stored date is kept as the fiscal start month.
                    Dim fystartmon As Date = Convert.ToDateTime([set].Fields(DBA.INFTABLE.fystartmon).Value)

                    appropriations.StartMonth = Convert.ToInt16(fystartmon.Month)

                End If

                Dim appropriationCollection As AppropriationCollection = appropriations.Appropriations

                'Read all appropriations.
                Dim subset As Recordset = OpenAppropriationRecordset(description)

                Try

                    While Not subset Is Nothing AndAlso Not subset.EOF

                        Dim name As String = Convert.ToString(subset.Fields(DBA.APPROP.descriptio).Value)
                        Dim appropriationId As String = Convert.ToString(subset.Fields(DBA.APPROP.appid).Value)

                        SetProgression(ProgressEventEnum.Inner, name, subset.RecordCount, subset.AbsolutePosition)

                        Dim appropriate As New Appropriation(appropriations)

                        appropriate.Name = name
                        appropriate.Term = Convert.ToString(subset.Fields(DBA.APPROP.term).Value)
                        appropriate.Agency = Convert.ToString(subset.Fields(DBA.APPROP.agency).Value)
                        appropriate.Currency = Convert.ToString(subset.Fields(DBA.APPROP.currency).Value)
                        appropriate.Phase = Convert.ToString(subset.Fields(DBA.APPROP.phase).Value)
                        appropriate.SourceCode = Convert.ToString(subset.Fields(DBA.APPROP.sourcecode).Value)
                        appropriate.SourceDescription = Convert.ToString(subset.Fields(DBA.APPROP.sourcedesc).Value)
                        appropriate.BaseYear = Convert.ToInt16(subset.Fields(DBA.APPROP.baseyear).Value)
                        appropriate.Revision = Convert.ToDateTime(subset.Fields(DBA.APPROP.revisionda).Value)
                        ' appid must be numeric text. An empty or non-numeric value makes
                        ' Convert.ToInt32 throw FormatException, which ends the read.
                        appropriate.Code = Convert.ToInt32(appropriationId)

                        Dim indicies As InflationRatesCollection = appropriate.InflationRates

                        'Read all indices.
                        Dim values As Recordset = OpenIndicesRecordset(description, appropriationId)

                        Try

                            While Not values Is Nothing AndAlso Not values.EOF

                                Dim year As Short = Convert.ToInt16(values.Fields(DBA.INDICES.year).Value)

                                Dim inflationRates As New InflationRates(year)

                                inflationRates.Compound = Convert.ToDouble(values.Fields(DBA.INDICES.raw).Value)
                                inflationRates.Composite = Convert.ToDouble(values.Fields(DBA.INDICES.weighted).Value)

                                indicies.Add(inflationRates)

                                values.MoveNext()

                            End While

                        Finally

                            If Not values Is Nothing Then

                                values.Close()

                            End If

                        End Try

                        appropriationCollection.Add(appropriate)
                        subset.MoveNext()

                    End While

                Finally

                    If Not subset Is Nothing Then

                        subset.Close()

                    End If

                End Try

                inflationSets.Add(appropriations)
                [set].MoveNext()

            End While

        Finally

            If Not [set] Is Nothing Then

                [set].Close()

            End If

            FinishProgress(ProgressEventEnum.Inner)
            FinishProgress(ProgressEventEnum.Outer)

        End Try

        Return inflationSets

    End Function

    Public Function GetExpansionLibraries(ByVal definitions As DefinitionCollection) As LibraryCollection

        Return Me.GetExpansionLibraries(definitions, Nothing)

    End Function

    Public Function GetExpansionLibraries(ByVal definitions As DefinitionCollection, ByVal ParamArray wbsNames() As String) As LibraryCollection

        Dim libraries As New LibraryCollection()

        SetProgressStatus(ProgressEventEnum.Master, "Reading Expansion Libraries...")
        SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
        SetProgressStatus(ProgressEventEnum.Inner, String.Empty)
        InitiateProgress(ProgressEventEnum.Outer)

        Dim [set] As Recordset = OpenTableRecordset(DatabaseEnum.Ace, DBA.TABLES.WBS, wbsNames)

        Try

            While Not [set] Is Nothing AndAlso Not [set].EOF

                Dim name As String = Convert.ToString([set].Fields(DBA.WBS.descriptio).Value)
                Dim expansionId As String = Convert.ToString([set].Fields(DBA.WBS.wbsid).Value)

                SetProgression(ProgressEventEnum.Outer, name, [set].RecordCount, [set].AbsolutePosition)

                ' Only the WBS named "FAA Standard WBS" is converted; other rows only advance
                ' progress.
                If name = "FAA Standard WBS" Then

                    Dim library As New WbsLibrary(name, mIsSystem)
                    Dim expansions As ExpansionCollection = library.Expansions

                    library.Definition.Content = Me.GetDefinitionContent([set].Fields(DBA.WBS.definition).Value)

                    ' Items are taken from the SYSTEM or CUSTOM root whose expansioni matches
                    ' this WBS.
                    Dim items As Recordset = OpenWbsItemsRecordset(expansionId, mIsSystem)

                    Try

                        While Not items Is Nothing AndAlso Not items.EOF

                            Dim expansion As Expansion = Me.ReadExpansion(items)

                            If Not expansion Is Nothing Then

                                expansions.Add(expansion)
                                Me.AddDefinition(definitions, DBA.TABLES.WBSDEF, expansion.DefinitionKeyword)

                            End If

                            items.MoveNext()

                        End While

                    Finally

                        If Not items Is Nothing Then

                            items.Close()

                        End If

                    End Try

                    libraries.Add(library)

                End If

                [set].MoveNext()

            End While

        Finally

            If Not [set] Is Nothing Then

                [set].Close()

            End If

            FinishProgress(ProgressEventEnum.Outer)

        End Try

        Return libraries

    End Function

    Public Function GetCerLibraries(ByVal definitions As DefinitionCollection) As LibraryCollection

        Return Me.GetCerLibraries(definitions, Nothing)

    End Function

    Public Function GetCerLibraries(ByVal definitions As DefinitionCollection, ByVal ParamArray cerLibraryNames() As String) As LibraryCollection

        Dim libraries As New LibraryCollection()

        SetProgressStatus(ProgressEventEnum.Master, "Reading CER Libraries...")
        SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
        SetProgressStatus(ProgressEventEnum.Inner, String.Empty)
        InitiateProgress(ProgressEventEnum.Outer, String.Empty)

        Dim [set] As Recordset = OpenTableRecordset(DatabaseEnum.Ace, DBA.TABLES.CERLIB, cerLibraryNames)

        Try

            While Not [set] Is Nothing AndAlso Not [set].EOF

                Dim name As String = Convert.ToString([set].Fields(DBA.CERLIB.descriptio).Value)

                ' Only the "USCM8 CERs" library is converted.
                If name = "USCM8 CERs" Then

                    SetProgression(ProgressEventEnum.Outer, name, [set].RecordCount, [set].AbsolutePosition)
                    InitiateProgress(ProgressEventEnum.Inner, String.Empty)

                    Dim library As New MethodologyLibrary(name, mIsSystem)

                    library.Definition.Content = Me.GetDefinitionContent([set].Fields(DBA.CERLIB.definition).Value)
                    ' Definitions referenced by the CERs are added to the shared collection as
                    ' a side effect.
                    library.Cers.AddRange(Me.GetCers(name, definitions))

                    libraries.Add(library)

                End If

                [set].MoveNext()

            End While

        Finally

            If Not [set] Is Nothing Then

                [set].Close()

            End If

            FinishProgress(ProgressEventEnum.Outer)

        End Try

        Return libraries

    End Function

    ''' <summary>
    ''' Retrieves all expansion sets.
    ''' </summary>
    ''' <param name="definitions">Indicates the definition collection to which any referenced definitions are added.</param>
    Public Function GetExpansionSets(ByVal definitions As DefinitionCollection) As ExpansionSetCollection

        Dim expansionSets As New ExpansionSetCollection()

        SetProgressStatus(ProgressEventEnum.Master, "Reading Expansion Sets...")
        SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
        SetProgressStatus(ProgressEventEnum.Inner, String.Empty)
        InitiateProgress(ProgressEventEnum.Outer, String.Empty)

        ' Read the WBSITEMS table of this database into memory and work with that. Its fields
        ' come in column order, which the WBSITEMS enum ordinals used below address.
        Dim tempWbsItems As Recordset = OpenTableRecordset(DatabaseEnum.Ace, DBA.TABLES.WBSITEMS)

        Dim [set] As Recordset = OpenDistinctWbsItemsRecordset()

        Try

            While Not [set] Is Nothing AndAlso Not [set].EOF

                Dim key As String = Convert.ToString([set].Fields(0).Value)

                SetProgression(ProgressEventEnum.Outer, key, [set].RecordCount, [set].AbsolutePosition)
                InitiateProgress(ProgressEventEnum.Inner)

                Dim expansionSet As New ExpansionSet()

                expansionSet.Id = key

                ' Manually create all appropriate expansion sets which are not necessarily stored in the database.
                If key = "NEWFAA" OrElse (key.StartsWith("NFAA")) Then

                    ' Only parent IDs NEWFAA or those starting with NFAA become expansion
                    ' sets; all other keys are read and skipped. StartsWith is a method call,
                    ' so Option Compare Text does not apply to it, but the = test does ignore
                    ' case.
                    expansionSets.Add(key, expansionSet)

                    ' The whole in-memory set is rescanned from the first row for each key.
                    ' Its rows are matched on parentid, so the cost grows with keys times
                    ' rows.
                    tempWbsItems.MoveFirst()
                    While Not tempWbsItems Is Nothing AndAlso Not tempWbsItems.EOF

                        If key = Convert.ToString(tempWbsItems.Fields(DBA.WBSITEMS.parentid).Value) Then

                            Dim itemName As String = Convert.ToString(tempWbsItems.Fields(DBA.WBSITEMS.itemname).Value)

                            SetProgression(ProgressEventEnum.Inner, itemName, tempWbsItems.RecordCount, tempWbsItems.AbsolutePosition)

                            Dim definition As Expansion = Me.ReadExpansion(tempWbsItems)

                            If Not definition Is Nothing Then

                                expansionSet.Expansions.Add(definition)
                                Me.AddDefinition(definitions, DBA.TABLES.WBSDEF, definition.DefinitionKeyword)

                            End If

                        End If

                        tempWbsItems.MoveNext()

                    End While

                End If

                [set].MoveNext()

            End While

        Finally

            If Not [set] Is Nothing Then

                [set].Close()

            End If

            If Not tempWbsItems Is Nothing Then
                tempWbsItems.Close()
            End If

            FinishProgress(ProgressEventEnum.Inner)
            FinishProgress(ProgressEventEnum.Outer)

        End Try

        Return expansionSets

    End Function

    ' Parameters and Theories
    Public Function GetVariables(ByVal definitions As DefinitionCollection) As VariableCollection

        Dim variables As New VariableCollection()

        SetProgressStatus(ProgressEventEnum.Master, "Reading Parameters/Variables...")
        SetProgressStatus(ProgressEventEnum.Outer, String.Empty)
        InitiateProgress(ProgressEventEnum.Outer)

        Dim [set] As Recordset = Me.OpenTableRecordset(DatabaseEnum.Ace, DBA.TABLES.PARAM)

        Try

            While Not [set] Is Nothing AndAlso Not [set].EOF

                Dim name As String = Convert.ToString([set].Fields(DBA.PARAM.descriptio).Value)

                SetProgression(ProgressEventEnum.Outer, name, [set].RecordCount, [set].AbsolutePosition)

                Dim var As New Variable()

                ' Default properties...
                var.Name = Convert.ToString([set].Fields(DBA.PARAM.varname).Value)
                var.Description = Convert.ToString([set].Fields(DBA.PARAM.descriptio).Value)
                var.DefinitionKeyword = Convert.ToString([set].Fields(DBA.PARAM.defid).Value)

                ' dynamic properties... 
                var(FieldIdEnum.FiscalYear) = Convert.ToString([set].Fields(DBA.PARAM.fy).Value)             ' i.e. "1999", "1999,2000,2001", "1990-1999,2001-2020", etc.
                var(FieldIdEnum.Units) = Convert.ToString([set].Fields(DBA.PARAM.units).Value)               ' i.e. "1000", etc.
                var(FieldIdEnum.Fee) = Convert.ToString([set].Fields(DBA.PARAM.fee).Value)                   ' i.e. "7.76%"
                var(FieldIdEnum.GeneralAndAdministrative) = Convert.ToString([set].Fields(DBA.PARAM.ga).Value)            ' i.e. "5.9%"
                var(FieldIdEnum.Overhead) = Convert.ToString([set].Fields(DBA.PARAM.overhead).Value)         ' i.e. "44.07%"
                var(FieldIdEnum.LearningSlope) = Convert.ToString([set].Fields(DBA.PARAM.lrnslope).Value)    ' i.e. "0.9", "85%", "Discrete", "Cumulative Average", etc.
                var(FieldIdEnum.Theory) = Convert.ToString([set].Fields(DBA.PARAM.theory).Value)             ' i.e. "Linear", "Mid-value between Beginning and End", "Specific Value in the Past", "Discrete Logarithmic", etc.
                var(FieldIdEnum.ReferenceCost) = Convert.ToString([set].Fields(DBA.PARAM.refcost).Value)     ' i.e. "50.0"
                var(FieldIdEnum.RateSlope) = Convert.ToString([set].Fields(DBA.PARAM.rateslope).Value)       ' i.e. "71%", etc.
                var(FieldIdEnum.PercentSpent) = Convert.ToString([set].Fields(DBA.PARAM.pctspent).Value)     ' i.e. "71%", etc.
                var(FieldIdEnum.PercentTime) = Convert.ToString([set].Fields(DBA.PARAM.pcttime).Value)       ' i.e. "57%", etc.
                var(FieldIdEnum.Peakness) = Convert.ToString([set].Fields(DBA.PARAM.peakness).Value)         ' i.e. "36%", "Equal with PosQts", "Equal, No Money on Last PosQts", etc.

                ' Parameter definitions are looked up in WBSDEF, the same table used for WBS
                ' items.
                Me.AddDefinition(definitions, DBA.TABLES.WBSDEF, var.DefinitionKeyword)
                variables.Add(var)

                [set].MoveNext()

            End While

        Finally

            If Not [set] Is Nothing Then

                [set].Close()

            End If

            FinishProgress(ProgressEventEnum.Outer)

        End Try

        Return variables

    End Function

    Public Function GetCers(ByVal libraryName As String, ByVal definitions As DefinitionCollection) As CerCollection

        Dim Cers As New CerCollection()

        InitiateProgress(ProgressEventEnum.Inner, String.Empty)

        Dim cerCount As Integer = 0
        Dim CerArray() As CerBase
        Dim DescriptionArray() As String
        Dim IndentingArray() As Integer

        Dim headers As Recordset = Me.OpenCerRecordset(libraryName)

        Try

            ' Read the Cers along with their CERID and indentation so they can be sorted and assigned properly to their parent if they belong to one.
            If Not headers Is Nothing AndAlso headers.RecordCount > 0 Then

                ' RecordCount is exact here only because OpenRecordset uses a client-side
                ' static cursor. The three arrays are sized from it, and the loop fills
                ' exactly that many slots.
                cerCount = headers.RecordCount
                ' Slot i holds the i-th row read, in the same order as DescriptionArray and
                ' IndentingArray, which the sort relies on.
                ReDim CerArray(0 To cerCount - 1)
                ReDim DescriptionArray(0 To cerCount - 1)
                ReDim IndentingArray(0 To cerCount - 1)

                Dim i As Integer = 0

                While Not headers.EOF

                    Dim description As String = Convert.ToString(headers.Fields(DBA.CER.descriptio).Value)

                    If description Is Nothing Then

                        description = String.Empty

                    End If

                    ' The inner total is cerCount + 2 because sorting and grouping each take
                    ' one extra step after the rows are read (see the cerCount + 1 and
                    ' cerCount + 2 updates below).
                    SetProgression(ProgressEventEnum.Inner, description.Trim(), cerCount + 2, i + 1)

                    Dim cerId As Object = headers.Fields(DBA.CER.cerid).Value

                    If IsNumeric(cerId) Then

                        ' Numeric IDs are padded to 15 digits so the string sort below matches
                        ' numeric order. Example: 7 becomes "000000000000007" and sorts before
                        ' 12 ("000000000000012"); unpadded, "12" would sort before "7".
                        ' Non-numeric IDs are kept as read and compared as text. A numeric
                        ' value outside the Int32 range makes Convert.ToInt32 throw
                        ' OverflowException.
                        DescriptionArray(i) = Convert.ToInt32(cerId).ToString(CerIdNumberFormat)

                    Else

                        DescriptionArray(i) = Convert.ToString(cerId)

                    End If

                    Dim definitionKeyword As String = Convert.ToString(headers.Fields(DBA.CER.defid).Value)

                    Me.AddDefinition(definitions, DBA.TABLES.CERDEF, definitionKeyword)

                    ' The indent is measured before the spaces are trimmed. It is the only
                    ' record of nesting, because headers and CERs share one flat table.
                    IndentingArray(i) = Me.CountLeadingSpaces(description)
                    description = description.TrimStart(" ")

                    ' A row is a header only when status is HEADER and the equation is empty.
                    ' A HEADER row that has an equation is read as a CER. Under Option Compare
                    ' Text this comparison ignores case.
                    Dim status As String = Convert.ToString(headers.Fields(DBA.CER.status).Value)
                    Dim equation As String = Convert.ToString(headers.Fields(DBA.CER.equation).Value)

                    ' CER Header and Cers are combined within the same table (ugh!).  Therefore, do some advance filtering to determine the difference between headers and actual cers.
                    If status = "HEADER" AndAlso equation = String.Empty Then

                        ' We are dealing with a header.
                        Dim cerHeader As New CerGroup()
                        cerHeader.Description = description
                        cerHeader.DefinitionKeyword = definitionKeyword

                        CerArray(i) = cerHeader

                    Else

                        ' We are dealing with a cer.
                        Dim cerInstance As New Cer()
                        cerInstance.Description = description
                        cerInstance.DefinitionKeyword = definitionKeyword
                        cerInstance.PhaseCodes.AddRange(Me.ParseCsvField(headers.Fields(DBA.CER.phases).Value))
                        cerInstance.Values.AddRange(Me.ParseCsvField(headers.Fields(DBA.CER.cersubject).Value))
                        cerInstance.Equation.Parse(Convert.ToString(headers.Fields(DBA.CER.equation).Value))

                        ' Add corresponding dynamic fields.
                        cerInstance(FieldIdEnum.FiscalYear) = Convert.ToString(headers.Fields(DBA.CER.fy).Value)
                        cerInstance(FieldIdEnum.ReferenceCost) = Convert.ToString(headers.Fields(DBA.CER.refcost).Value)
                        cerInstance(FieldIdEnum.Fee) = Convert.ToString(headers.Fields(DBA.CER.fee).Value)
                        cerInstance(FieldIdEnum.Units) = Convert.ToString(headers.Fields(DBA.CER.units).Value)
                        cerInstance(FieldIdEnum.GeneralAndAdministrative) = Convert.ToString(headers.Fields(DBA.CER.ga).Value)
                        cerInstance(FieldIdEnum.Overhead) = Convert.ToString(headers.Fields(DBA.CER.overhead).Value)
                        cerInstance(FieldIdEnum.LearningSlope) = Convert.ToString(headers.Fields(DBA.CER.lrnslope).Value)
                        cerInstance(FieldIdEnum.RateSlope) = Convert.ToString(headers.Fields(DBA.CER.rateslope).Value)
                        cerInstance(FieldIdEnum.Theory) = Convert.ToString(headers.Fields(DBA.CER.theory).Value)
                        cerInstance(FieldIdEnum.PercentSpent) = Convert.ToString(headers.Fields(DBA.CER.pctspent).Value)
                        cerInstance(FieldIdEnum.PercentTime) = Convert.ToString(headers.Fields(DBA.CER.pcttime).Value)
                        cerInstance(FieldIdEnum.Peakness) = Convert.ToString(headers.Fields(DBA.CER.peakness).Value)
                        cerInstance(FieldIdEnum.RiskForm) = Convert.ToString(headers.Fields(DBA.CER.riskform).Value)
                        cerInstance(FieldIdEnum.LowInterpretation) = Convert.ToString(headers.Fields(DBA.CER.lowintr).Value)
                        cerInstance(FieldIdEnum.HighInterpretation) = Convert.ToString(headers.Fields(DBA.CER.highintr).Value)
                        cerInstance(FieldIdEnum.VerySimilarLowRange) = Convert.ToString(headers.Fields(DBA.CER.vsimlow).Value)
                        cerInstance(FieldIdEnum.VerySimilarHighRange) = Convert.ToString(headers.Fields(DBA.CER.vsimhigh).Value)
                        cerInstance(FieldIdEnum.SimilarLowRange) = Convert.ToString(headers.Fields(DBA.CER.simlow).Value)
                        cerInstance(FieldIdEnum.SimilarHighRange) = Convert.ToString(headers.Fields(DBA.CER.simhigh).Value)
                        cerInstance(FieldIdEnum.SomewhatDifferentLowRange) = Convert.ToString(headers.Fields(DBA.CER.sdifflow).Value)
                        cerInstance(FieldIdEnum.SomewhatDifferentHighRange) = Convert.ToString(headers.Fields(DBA.CER.sdiffhigh).Value)
                        cerInstance(FieldIdEnum.VeryDifferentLowRange) = Convert.ToString(headers.Fields(DBA.CER.difflow).Value)
                        cerInstance(FieldIdEnum.VeryDifferentHighRange) = Convert.ToString(headers.Fields(DBA.CER.diffhigh).Value)

                        CerArray(i) = cerInstance

                    End If

                    headers.MoveNext()
                    i += 1

                End While

            End If

        Finally

            If Not headers Is Nothing Then

                headers.Close()

            End If

        End Try

        If cerCount > 0 Then

            ' Step cerCount + 1 of cerCount + 2 marks the start of sorting.
            SetProgression(ProgressEventEnum.Inner, cerCount + 2, cerCount + 1)
            SetProgressStatus(ProgressEventEnum.Inner, "Sorting CERs")

            ' Sort the Cers (including the groups) by their CERID.
            Me.SortCers(CerArray, DescriptionArray, IndentingArray, New CaseInsensitiveComparer())

            SetProgression(ProgressEventEnum.Inner, cerCount + 2, cerCount + 2)
            SetProgressStatus(ProgressEventEnum.Inner, "Grouping CERs")

            ' Nest the CER instances within their assigned groups via the 'AssociativeStack' object.
            Dim hierarchy As New AssociativeStack()

            For i As Integer = 0 To cerCount - 1

                Dim item As CerBase = CerArray(i)

                ' Pop every open group whose indent is at least the current row's indent. What
                ' remains on top is the nearest shallower group, which becomes the parent.
                ' Example: a header at indent 0, a CER at indent 2, then a header at indent 0.
                ' The CER nests under the first header, and the second header pops it and goes
                ' to the top level.
                While hierarchy.Count > 0 AndAlso DirectCast(hierarchy.Value, Integer) >= IndentingArray(i)

                    hierarchy.Pop()

                End While

                ' An empty stack means no enclosing group, so the item goes in the top-level
                ' collection.
                If hierarchy.Count > 0 Then

                    CType(hierarchy.Peek(), CerGroup).Cers.Add(item)

                Else

                    Cers.Add(item)

                End If

                ' Only groups can take children, so only they are pushed, each with its own
                ' indent as the value that the pop test reads.
                If TypeOf item Is CerGroup Then

                    hierarchy.Push(item, IndentingArray(i))

                End If

            Next

        End If

        FinishProgress(ProgressEventEnum.Inner)

        Return Cers

    End Function

    Public Sub Dispose() Implements System.IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' All three fields are closed whatever the database type; unopened ones are Nothing
        ' and skipped.
        Me.CloseConnection(mCustomDbConnection)
        Me.CloseConnection(mAceitConnection)
        Me.CloseConnection(mAceConnection)

    End Sub

    Private Function ReadExpansion(ByVal wbsItemsRecordset As Recordset) As Expansion

        Dim expansion As New Expansion()

        Dim expansionId As String = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.expansioni).Value)

        ' An empty expansioni or "0" means the item has no expansion, so ExpansionId is left
        ' unset.
        If Not expansionId Is Nothing AndAlso expansionId.Length > 0 AndAlso expansionId <> "0" Then

            expansion.ExpansionId = expansionId

        End If

        expansion.Description = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.itemname).Value)
        expansion.UniqueId = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.uniqueid).Value)
        expansion.AppropriationId = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.approp).Value)
        expansion.WbsNumber = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.wbsnumber).Value)
        expansion.CesNumber = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.cesnumber).Value)
        expansion.DefinitionKeyword = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.defid).Value)
        expansion.SubjectKeyword = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.cersubject).Value)
        expansion.PhaseCode = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.phase).Value)
        expansion.ExecCode = Convert.ToString(wbsItemsRecordset.Fields(DBA.WBSITEMS.execcodes).Value)

        Return expansion

    End Function

    ''' <summary>
    ''' Returns an updated definitions collection and/or an updated library.  Since definitions are special in that they are 'keyword' based then you should interpret the return value as True = keyword was found (and updated properly) or False = keyword couldn't be found amongst the collections.
    ''' </summary>
    ''' <param name="definitions">Indicates the current definition collection to evaluate.</param>
    ''' <param name="keyword">Indicates the definition keyword.</param>
    Private Function AddDefinition(ByVal definitions As DefinitionCollection, ByVal table As DBA.TABLES, ByVal keyword As String) As Boolean

        Dim updated As Boolean

        ' With no collection, nothing is recorded and the result is False.
        If Not definitions Is Nothing Then

            Dim definition As Definition = definitions.Find(keyword)

            ' Definitions are looked up by keyword first, so each keyword is read from the
            ' database at most once per collection.
            If definition Is Nothing Then

                definition = Me.GetDefinition(table, keyword)

                If Not definition Is Nothing Then

                    definitions.Add(definition)
                    updated = True

                End If

            Else

                ' A keyword already in the collection counts as found.
                updated = True

            End If

        End If

        Return updated

    End Function

    Private Function GetDefinition(ByVal table As DBA.TABLES, ByVal keyword As String) As Definition

        Dim definition As Definition = Nothing

        ' An empty or missing keyword gives Nothing without querying.
        If Not keyword Is Nothing AndAlso keyword.Length > 0 Then

            Dim [set] As Recordset = Me.OpenDefinitionRecordset(table, keyword)

            Try

                If Not [set] Is Nothing AndAlso [set].RecordCount > 0 Then

                    ' Only the first matching row is used, and its content is read from the
                    ' second column.
                    Dim content As String = Me.GetDefinitionContent([set].Fields(1).Value)
                    definition = New Definition(keyword, content)

                End If

            Finally

                If Not [set] Is Nothing Then

                    [set].Close()

                End If

            End Try

        End If

        Return definition

    End Function

    Private Function GetDefinitionContent(ByVal binaryData As Object) As String

        Dim content As String = Nothing

        ' Only Byte() values are converted. DBNull, strings and other types give Nothing.
        ' ASCII decoding maps bytes above 127 to '?'.
        If Not IsDBNull(binaryData) AndAlso TypeOf binaryData Is Byte() Then

            content = System.Text.Encoding.ASCII.GetString(CType(binaryData, Byte()))

        End If

        Return content

    End Function

    Private Function ParseCsvField(ByVal csvData As Object) As String()

        ' Null, DBNull and empty text all give an empty array, so AddRange callers need no
        ' null check.
        If Not IsDBNull(csvData) AndAlso TypeOf (csvData) Is String Then

            Dim csvString As String = CType(csvData, String)

            If csvString.Length > 0 Then

                Return ParseCsvString(csvString, """"c)

            End If

        End If

        Return New String() {}

    End Function

    Private Function GetHashtable(ByVal database As DatabaseEnum, ByVal table As DBA.TABLES, ByVal keyFieldIndex As Integer, ByVal valueFieldIndex As Integer) As Hashtable

        Dim values As New Hashtable()
        Dim [set] As Recordset = Me.OpenTableRecordset(Me.GetConnection(database), table)

        If Not [set] Is Nothing Then

            Try

                ' Rows are sorted by the value column before loading. Hashtable.Add throws on
                ' a duplicate key, so key values must be unique in the table.
                [set].Sort = String.Format("{0} ASC", [set].Fields(valueFieldIndex).Name)

                While Not [set].EOF

                    Dim key As String = Convert.ToString([set].Fields(keyFieldIndex).Value)
                    Dim value As String = Convert.ToString([set].Fields(valueFieldIndex).Value)

                    values.Add(key, value)
                    [set].MoveNext()

                End While

            Finally

                If Not [set] Is Nothing Then

                    [set].Close()

                End If

            End Try

        End If

        Return values

    End Function

    ' INFTABLE: description -> inftableid.
    Private Function OpenAppropriationRecordset(ByVal inflationTableName As String) As Recordset

        ' A Static local in an instance method lives once per instance. The statement is built
        ' with {n} placeholders on first use and formatted with escaped values on every call.
        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            sqlStatement = BuildSelectStatement(FormSelectAllClause("APPROP"), FormFromClause("INFTABLE", "APPROP"), "INFTABLE.inftableid = APPROP.inftableid", "INFTABLE.descriptio = '{0}'")

        End If

        Return OpenRecordset(GetConnection(DatabaseEnum.Aceit), String.Format(sqlStatement, EscapeSqlValue(inflationTableName)))

    End Function

    ' INFTABLE: description -> inftableid -> appid and APPROP: appid -> inftableid.
    Private Function OpenIndicesRecordset(ByVal inflationTableName As String, ByVal appropriationId As String) As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            sqlStatement = BuildSelectStatement(FormSelectAllClause("INDICES"), FormFromClause("APPROP", "INFTABLE", "INDICES"), "INFTABLE.descriptio = '{0}'", "APPROP.inftableid = INFTABLE.inftableid", "APPROP.inftableid = INDICES.inftableid", "APPROP.appid = INDICES.appid", "APPROP.appid = '{1}'")

        End If

        Return OpenRecordset(GetConnection(DatabaseEnum.Aceit), String.Format(sqlStatement, EscapeSqlValue(inflationTableName), EscapeSqlValue(appropriationId)))

    End Function

    Private Function OpenDistinctWbsItemsRecordset() As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            ' The SYSTEM and CUSTOM roots are excluded, leaving only the parent IDs of nested
            ' items.
            sqlStatement = BuildSelectStatement("DISTINCT WBSITEMS.parentid", FormFromClause("WBSITEMS"), "Not parentid = 'SYSTEM'", "Not parentid = 'CUSTOM'")

        End If

        Return OpenRecordset(GetConnection(DatabaseEnum.Ace), sqlStatement)

    End Function

    Private Function OpenWbsItemsRecordset(ByVal parentId As String) As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            ' BuildSelectStatement joins WHERE terms with AND, so ORDER BY can only ride on
            ' the last term, as here.
            sqlStatement = BuildSelectStatement(FormSelectAllClause, FormFromClause("WBSITEMS"), "parentid = '{0}' Order by wbsorder ASC")

        End If

        Return OpenRecordset(GetConnection(DatabaseEnum.Ace), String.Format(sqlStatement, EscapeSqlValue(parentId)))

    End Function

    Private Function OpenWbsItemsRecordset(ByVal wbsId As String, ByVal isSystem As Boolean) As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            sqlStatement = BuildSelectStatement(FormSelectAllClause, FormFromClause("WBSITEMS", "WBS"), "WBSITEMS.parentid = '{0}'", "WBSITEMS.expansioni = WBS.wbsid", "WBSITEMS.expansioni = '{1}'")

        End If

        ' The first placeholder gets the literal SYSTEM or CUSTOM and needs no escaping. Only
        ' the WBS ID comes from data.
        Return OpenRecordset(GetConnection(DatabaseEnum.Ace), String.Format(sqlStatement, WeldeMex.Aceit.Util.Strings.IIf(isSystem, "SYSTEM", "CUSTOM"), EscapeSqlValue(wbsId)))

    End Function

    ' CERLIB: cerlibid -> description, CER: crlibid -> cerlibid
    Private Function OpenCerRecordset(ByVal cerLibraryDescription As String) As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            sqlStatement = BuildSelectStatement(FormSelectAllClause("CER"), FormFromClause("CERLIB", "CER"), "CERLIB.cerlibid = CER.crlibid", "CERLIB.descriptio = '{0}'")

        End If

        Return OpenRecordset(GetConnection(DatabaseEnum.Ace), String.Format(sqlStatement, EscapeSqlValue(cerLibraryDescription)))

    End Function

    Private Function OpenDefinitionRecordset(ByVal table As DBA.TABLES, ByVal definitionKeyword As String) As Recordset

        Static sqlStatement As String

        If sqlStatement Is Nothing Then

            ' {0} is used twice, for the table and the column qualifier. Example: table CERDEF
            ' and keyword X give "SELECT * FROM CERDEF WHERE CERDEF.defid = 'X'".
            sqlStatement = BuildSelectStatement(FormSelectAllClause, FormFromClause("{0}"), "{0}.defid = '{1}'")

        End If

        ' Definitions are always read through the Ace connection, whichever table is named.
        Return OpenRecordset(GetConnection(DatabaseEnum.Ace), String.Format(sqlStatement, table, EscapeSqlValue(definitionKeyword)))

    End Function

    Private Function OpenTableRecordset(ByVal database As DatabaseEnum, ByVal table As DBA.TABLES, ByVal ParamArray descriptions() As String) As Recordset

        Return Me.OpenTableRecordset(Me.GetConnection(database), table, descriptions)

    End Function

    Private Function OpenTableRecordset(ByVal connection As Connection, ByVal table As DBA.TABLES, ByVal ParamArray descriptions() As String) As Recordset

        Dim where() As String = Nothing

        ' Nothing or an empty list means no filter, so every row of the table is returned.
        If Not descriptions Is Nothing AndAlso descriptions.Length > 0 Then

            ' Example: names "A" and "B" on INFTABLE give "INFTABLE.descriptio = 'A' OR
            ' INFTABLE.descriptio = 'B'". This is passed as the only WHERE term.
            where = New String() {FormFilterClause(table.ToString & ".descriptio", descriptions)}

        End If

        Dim sqlStatement As String = Me.BuildSelectStatement(Me.FormSelectAllClause(), Me.FormFromClause(table.ToString), where)

        Return Me.OpenRecordset(connection, sqlStatement)

    End Function

    Private Function OpenRecordset(ByVal connection As Connection, ByVal sqlStatement As String) As Recordset

        Try

            If Not connection Is Nothing Then

                Dim [set] As New Recordset

                ' A client-side static cursor is required because callers read RecordCount and
                ' AbsolutePosition for progress and array sizing.
                [set].CursorLocation = CursorLocationEnum.adUseClient
                [set].Open(sqlStatement, connection, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly, CommandTypeEnum.adCmdText)
                ' Any failure to open or position the recordset returns Nothing instead of
                ' throwing. Every caller loops only while the set is non-Nothing, so a failed
                ' query reads as no rows.
                [set].MoveFirst()
                Return [set]

            End If

        Catch ex As Exception

            Return Nothing

        End Try

        Return Nothing

    End Function

    Private Function GetConnection(ByVal database As DatabaseEnum) As Connection

        ' A system database uses two connections chosen by DatabaseEnum. A custom database
        ' uses one connection for both, so the database argument is ignored.
        If mIsSystem Then

            If database = DatabaseEnum.Ace Then

                If mAceConnection Is Nothing Then

                    ' The database file is preferred, with the write file as a fallback,
                    ' because GetConnectionPath returns the first name that exists.
                    mAceConnection = Me.OpenConnection(Me.GetConnectionPath(mPath, AceDatabase, AceWriteFile))

                End If

                Return mAceConnection

            ElseIf database = DatabaseEnum.Aceit Then

                If mAceitConnection Is Nothing Then

                    mAceitConnection = Me.OpenConnection(Me.GetConnectionPath(mPath, AceitDatabase, AceitWriteFile))

                End If

                Return mAceitConnection

            End If

        Else

            ' Custom connections try custom.db first, then sharecus.db.
            If mCustomDbConnection Is Nothing Then

                mCustomDbConnection = Me.OpenConnection(Me.GetConnectionPath(mPath, CustomDatabase, SharedCustomDatabase))

            End If

            Return mCustomDbConnection

        End If

        Return Nothing

    End Function

    Private Function OpenConnection(ByVal fullName As String) As Connection

        ' The specified path must be within a known data source (i.e. ODBC, Access driver).
        Dim connection As New Connection

        ' The DSN must already be defined on the machine. DATABASE selects the file within it.
        connection.Open(String.Format("DSN={0}; DATABASE={1};", DataSourceName, fullName))

        ' Open normally throws on failure; this check also turns a connection that is not open
        ' into an exception.
        If connection.State <> ObjectStateEnum.adStateOpen Then

            Throw New Exception(String.Format("Failed to establish a connection to the database '{0}'.", fullName))

        End If

        Return connection

    End Function

    Private Sub CloseConnection(ByRef connection As Connection)

        If Not connection Is Nothing Then

            ' Because the parameter is ByRef, the field itself is cleared. A second Dispose is
            ' then a no-op, and a later GetConnection opens a new connection.
            connection.Close()
            connection = Nothing

        End If

    End Sub

    Private Function GetConnectionPath(ByVal path As String, ByVal ParamArray fileNames() As String) As String

        ' For a folder, the result is the first listed file that exists, or Nothing if none
        ' does. Any other path is returned unchanged, as a direct file path.
        If Directory.Exists(path) Then

            If Not fileNames Is Nothing AndAlso fileNames.Length > 0 Then

                For Each fileName As String In fileNames

                    Dim fullName As String

                    fullName = JoinNameAndPath(path, fileName)

                    If File.Exists(fullName) Then

                        Return fullName

                    End If

                Next

            End If

        Else

            Return path

        End If

        Return Nothing

    End Function

    Private Function BuildSelectStatement(ByVal [select] As String, ByVal from As String, ByVal ParamArray where() As String) As String

        If Not where Is Nothing AndAlso where.Length > 0 Then

            Return String.Format("SELECT {0} FROM {1} WHERE {2}", [select], from, String.Join(" AND ", where))

        Else

            Return String.Format("SELECT {0} FROM {1}", [select], from)

        End If

    End Function

    Private Function FormFromClause(ByVal ParamArray tables() As String) As String

        Return String.Join(", ", tables)

    End Function

    Private Function FormSelectAllClause() As String

        ' Used only with queries on a single table or where every joined column is wanted.
        Return String.Format("*")

    End Function

    Private Function FormSelectAllClause(ByVal item As String) As String

        Return String.Format("{0}.*", item)

    End Function

    Private Function FormFilterClause(ByVal field As String, ByVal ParamArray values() As String) As String

        ' values must not be Nothing; the only caller checks this first.
        Dim filters(0 To values.Length - 1) As String

        For i As Integer = 0 To values.Length - 1

            filters(i) = String.Format("{0} = '{1}'", field, EscapeSqlValue(values(i)))

        Next

        Return String.Join(" OR ", filters)

    End Function

    ' Doubles any single quotes so the value can be placed within a quoted SQL literal.
    Private Function EscapeSqlValue(ByVal value As String) As String

        ' Nothing is returned as is, and String.Format then renders it as empty text.
        If value Is Nothing Then

            Return value

        End If

        Return value.Replace("'", "''")

    End Function

    ''' <summary>
    ''' Insertion sort over three parallel arrays. All three are moved together, so index i
    ''' still refers to the same CER, ID and indent afterwards. The loop stops on Compare &lt;=
    ''' 0, so rows with equal IDs keep their read order. Example: IDs "3","1","2" become
    ''' "1","2","3".
    ''' </summary>
    Private Sub SortCers(ByRef CersArray() As CerBase, ByVal CerIdsArray() As String, ByVal IndentationArray() As Integer, ByVal Comparer As IComparer)

        For i As Integer = 1 To CerIdsArray.Length - 1

            Dim ArrayObject(0 To 2) As Object
            ArrayObject(0) = CersArray(i)
            ArrayObject(1) = CerIdsArray(i)
            ArrayObject(2) = IndentationArray(i)

            ' j is declared outside the For so its final value is still available after the
            ' loop, where it fixes the insert position.
            Dim j As Integer

            For j = i - 1 To 0 Step -1

                If Comparer.Compare(CerIdsArray(j), ArrayObject(1)) <= 0 Then

                    Exit For

                End If

                CerIdsArray(j + 1) = CerIdsArray(j)
                CersArray(j + 1) = CersArray(j)
                IndentationArray(j + 1) = IndentationArray(j)

            Next

            ' If the inner loop ran out, j is -1 and the saved row lands at index 0. If it
            ' stopped early, the row lands just after the first ID that is not greater than
            ' it.
            CersArray(j + 1) = ArrayObject(0)
            CerIdsArray(j + 1) = ArrayObject(1)
            IndentationArray(j + 1) = ArrayObject(2)

        Next

    End Sub

    ''' <summary>
    ''' Only space characters count toward the indent; tabs do not. Example: "   Airframe" gives
    ''' 3.
    ''' </summary>
    Private Function CountLeadingSpaces(ByVal description As String) As Integer

        If Not description Is Nothing AndAlso description.Length > 0 Then

            Dim trimmedString As String = description.TrimStart(" ")

            Return description.Length - trimmedString.Length

        End If

        Return 0

    End Function

#Region " Progress Methods "

    Private Sub InitiateProgress(ByVal [event] As ProgressEventEnum)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Initiating))

    End Sub

    Private Sub InitiateProgress(ByVal [event] As ProgressEventEnum, ByVal message As String)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Initiating, message))

    End Sub

    Private Sub FinishProgress(ByVal [event] As ProgressEventEnum)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Finished))

    End Sub

    Private Sub FinishProgress(ByVal [event] As ProgressEventEnum, ByVal message As String)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Finished, message))

    End Sub

    Private Sub SetProgression(ByVal [event] As ProgressEventEnum, ByVal total As Integer, ByVal processed As Integer)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Progression, CLng(total), CLng(processed)))

    End Sub

    Private Sub SetProgression(ByVal [event] As ProgressEventEnum, ByVal message As String, ByVal total As Integer, ByVal processed As Integer)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Progression, message, CLng(total), CLng(processed)))

    End Sub

    Private Sub SetProgressStatus(ByVal [event] As ProgressEventEnum, ByVal message As String)

        Me.RaiseProgressEvent([event], New ProgressEventArgs(ProgressStateEnum.Status, message))

    End Sub

    Private Function RaiseProgressEvent(ByVal [event] As ProgressEventEnum, ByVal e As ProgressEventArgs) As Boolean

        ' Each progress level raises its own event so listeners can show master, outer and
        ' inner bars separately.
        Select Case [event]

            Case ProgressEventEnum.Inner

                RaiseEvent InnerProgress(Me, e)

            Case ProgressEventEnum.Outer

                RaiseEvent OuterProgress(Me, e)

            Case ProgressEventEnum.Master

                RaiseEvent MasterProgress(Me, e)

        End Select

        ' A handler cancels by setting e.Cancel. The plain exception thrown here unwinds
        ' through the Finally blocks, which still close recordsets and raise Finish events.
        If e.Cancel Then

            Throw New Exception()

        End If

        Return False

    End Function

#End Region

End Class
