Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Workspace
Imports WeldeMex.Aceit.Util

Namespace Inflation

''' <summary>
''' Provides a runtime, in-memory cache of appropriations.
''' </summary>
<Guid("7CDC59BC-30FC-483D-9091-B334D79938A7"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAppropriationCache

	''' <summary>
	''' The name of the library which contains this <see cref="AppropriationCache">Cache</see>.
	''' </summary>
	''' <value>The <see cref="String">Name</see>.</value>
	''' <exception cref="Exception">Thrown when the value is empty, contains only white-space, or contains invalid characters.</exception>
	Property Name() As String

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="AppropriationCache">Cache</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean


	''' <summary>
	''' Gets a collection of the <see cref="AppropriationCache">Cache's</see> active <see cref="InflationTableCollection">Inflation Tables</see>.
	''' </summary>
	''' <value>The <see cref="InflationTableCollection">InflationTableCollection</see> for this <see cref="AppropriationCache">Cache</see>.</value>
	ReadOnly Property ActiveTables() As InflationTableCollection

	''' <summary>
	''' Gets a collection of the <see cref="AppropriationCache">Cache's</see> <see cref="Appropriation">Appropriations</see>.
	''' </summary>
	''' <param name="IncludeActiveTables">Determines if the <see cref="AppropriationCollection">AppropriationCollection</see> should include
	''' <see cref="Appropriation">Appropriations</see> in the <see cref="ActiveTables">Active Tables</see>.</param>
	''' <exception cref="Exception">Thrown when existing <see cref="AppropriationTerm">Terms</see> can't be resolved.</exception>
	''' <returns>The <see cref="AppropriationCollection">AppropriationCollection</see> representing the collection of <see cref="Appropriation">Appropriations</see> associated with
	''' this <see cref="AppropriationCache">Cache</see>.</returns>
	Default ReadOnly Property Appropriations(IncludeActiveTables As Boolean) As AppropriationCollection

	''' <summary>
	''' Gets or sets the <see cref="SourceBase">Source</see> of this <see cref="AppropriationCache">Cache</see>.
	''' </summary>
	''' <value>The <see cref="SourceBase">SourceBase</see> instance that owns the underlying data store of this <see cref="AppropriationCache">Cache</see>.</value>
	Property Source() As SourceBase

	''' <summary>
	''' Sets the XML used to initialize the <see cref="AppropriationCache">Cache</see>.
	''' </summary>
	''' <param name="XmlString">The <see cref="String">XmlString</see> representing an Inflation Library Table.</param>
	''' <exception cref="Exception">This method is not supported by the base class and must be overridden.</exception>
	Sub SetXml(xmlString As String)

	''' <summary>
	''' Gets the XML used to initialize the <see cref="AppropriationCache">Cache</see>.
	''' </summary>
	''' <returns>The XML representation of the <see cref="AppropriationCache">Cache</see>.</returns>
	Function GetUnsignedXml() As String


	''' <summary>
	''' LoadSource and UpdateSource have no docs, but in a dual COM interface every member still
	''' holds a vtable slot in the order declared. Inserting, removing or moving either one shifts
	''' Commit and every later member, so early-bound COM clients built against this GUID would call
	''' the wrong method. Add new members at the end or publish them under a new GUID. Both flags
	''' are passed by value, and the interface sets no rule on how they combine.
	''' </summary>
	Sub LoadSource(reload As Boolean, deep As Boolean)
	''' <summary>
	''' UpdateSource takes no arguments and returns nothing. A failure can reach the caller only as
	''' an exception, which COM clients see as a failed HRESULT.
	''' </summary>
	Sub UpdateSource()


	''' <summary>
	''' Updates modifications to the <see cref="AppropriationCache">Cache</see> and all of its elements.
	''' </summary>
	''' <exception cref="Exception">Appropriate exceptions are thrown in the event of any database or XML errors.</exception>
	Sub Commit()

	''' <summary>
	''' Find an appropriation with the given Code.
	''' </summary>
	''' <param name="Code">The appropriation code to find.</param>
	''' <returns>The matching appropriation.</returns>
	Function FindAppropriationByCode(Code As Integer, IncludeActiveTables As Boolean, ByRef FoundInCache As Boolean) As Appropriation


	''' <summary>
	''' This is the term counterpart of FindAppropriationByCode, and it follows the same pattern as
	''' FindAppropriation with Type set to Term. FoundInCache is ByRef so the method can report
	''' where the match came from as well as return it. If a caller passes a literal or an
	''' expression, VB hands over a temporary copy and the flag is lost, so pass a variable. Term is
	''' a String, so case and white-space matching are up to the implementation.
	''' AppropriationTypeEnum notes that lookups by term are open to misspellings, while codes are
	''' not.
	''' </summary>
	Function FindAppropriationByTerm(Term As String, IncludeActiveTables As Boolean, ByRef FoundInCache As Boolean) As Appropriation

	''' <summary>
	''' Find an appropriation with the given Id.
	''' </summary>
	''' <param name="Id">The identifier to find.</param>
	''' <param name="Type">The Id type: either Term or Code.</param>
	''' <returns>The matching appropriation.</returns>
	Function FindAppropriation(Id As String, ByRef Type As AppropriationTypeEnum, IncludeActiveTables As Boolean, ByRef FoundInCache As Boolean) As Appropriation

	''' <summary>
	''' Determines if the vendor with the given appropriation code occurs in the XML.
	''' </summary>
	''' <param name="Code">The appropriation code to query.</param>
	''' <returns>True if the Appropriation code was found; false otherwise.</returns>
	Function HasAppropriationCode(Code As Integer) As Boolean

	''' <summary>
	''' Determines if the vendor with the given appropriation term occurs in the XML.
	''' </summary>
	''' <param name="Term">The appropriation term to query.</param>
	''' <returns>True if the Appropriation term was found; false otherwise.</returns>
	Function HasAppropriationTerm(Term As String) As Boolean

	''' <summary>
	''' Finds an appropriation and returns a boolean flag determining whether the appropriation was 
	''' found.
	''' </summary>
	''' <param name="Id">The appropriation ID.</param>
	''' <param name="Type">The ID type (Term or Code).</param>
	''' <returns>True if the appropriation was found; false otherwise.</returns>
	Function HasAppropriation(Id As String, ByRef Type As AppropriationTypeEnum) As Boolean

	''' <summary>
	''' Applies an inflation factor to a value given its appropriation code and base-year and target-year.
	''' </summary>
	''' <param name="Code">The appropriation code of the source.</param>
	''' <param name="Value">The value to inflate.</param>
	''' <param name="FromYear">The base-year to inflate from.</param>
	''' <param name="ToYear">The target-year to inflate to.</param>
	''' <param name="Method">The inflation method.</param>
	''' <returns>The inflated value.</returns>
	Function InflateByCode(Code As Integer, Value As Double, FromYear As Short, ToYear As Short, Method As InflationMethodEnum) As Double

	''' <summary>
	''' Applies an inflation factor to a value given its appropriation term and base-year and target-year.
	''' </summary>
	''' <param name="Term">The appropriation term of the source.</param>
	''' <param name="Value">The value to inflate.</param>
	''' <param name="FromYear">The base-year to inflate from.</param>
	''' <param name="ToYear">The target-year to inflate to.</param>
	''' <param name="Method">The inflation method.</param>
	''' <returns>The inflated value.</returns>
	Function InflateByTerm(Term As String, Value As Double, FromYear As Short, ToYear As Short, Method As InflationMethodEnum) As Double

	''' <summary>
	''' Applies an inflation factor to a value given its appropriation ID and base-year and target-year.
	''' </summary>
	''' <param name="Id">The appropriation ID of the source.</param>
	''' <param name="Type">The appropriation ID type: either term or code.</param>
	''' <param name="Value">The value to inflate.</param>
	''' <param name="FromYear">The base-year to inflate from.</param>
	''' <param name="ToYear">The target-year to inflate to.</param>
	''' <param name="Method">The inflation method.</param>
	''' <returns>The inflated value.</returns>
	Function Inflate(Id As String, ByRef Type As AppropriationTypeEnum, Value As Double, FromYear As Short, ToYear As Short, Method As InflationMethodEnum) As Double

	''' <summary>
	''' Refreshes any appropriations that are actively in use in the default engine.
	''' </summary>
	Function Refresh(Purge As Boolean) As Boolean

	''' <summary>
	''' Resets the inflation cache.
	''' </summary>
	Sub Reset()

End Interface

End Namespace
