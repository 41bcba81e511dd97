' Models discount-rate data for an inflation library. DiscountSet is an InflationSet whose items
' are DiscountTable objects, held in a DiscountTableCollection that the set owns. Each table holds
' a DiscountRatesCollection of DiscountRates rows keyed by term in years. The base set class
' drives loading and XML, while the overrides here supply element names, the set's description,
' table and revision attributes, and ways to build, clone, find and add tables by effective year.
' Tables parse their own XML in SetXml and emit unsigned XML in GetUnsignedXml, and a
' PropertiesTracker and AggregatesTracker together decide when an object reports itself modified.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off

Namespace Inflation
#Region "DiscountSet"
''' <summary>
''' Represents a set of discount tables.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("78141008-3166-4E71-9701-6212269649B8")>
Public Class DiscountSet

    Inherits InflationSet
    Implements IDiscountSet, IRevision, IDescription, IInflationTableName

#Region "Fields"
    Private mLibrary As Library
    ''' <summary>
    ''' Created on first use by GetItemCollection with this set as owner, and handed to every table
    ''' built by ItemFactory so that a table's GetOwner can reach this set.
    ''' </summary>
    Private mDiscountTables As DiscountTableCollection
    Private mIsSystem As Boolean
    Private mDescription As String
    Private mTable As String
    Private mRevision As DateTime
    Private mPropertiesTracker As Util.Events.PropertiesTracker
#End Region

#Region "Properties"
    Public ReadOnly Property Library As Library Implements IDiscountSet.Library
        Get
            Return mLibrary
        End Get
    End Property

    Public ReadOnly Property IsSystem As Boolean Implements IDiscountSet.IsSystem
        Get
            Return mIsSystem
        End Get
    End Property

    ''' <summary>
    ''' The getter defers to the base; the setter also propagates the key to the contained tables.
    ''' </summary>
    Public Overrides Property SigningKey As Util.Cryptography.ISigningKey
        Get
            Return MyBase.SigningKey
        End Get
        Set
            ' The base key is stored first so that the SigningKey read in the loop below sees the
            ' new value; reading DiscountTables also triggers a load, so tables not yet loaded are
            ' included.
            MyBase.SigningKey = Value
            For Each table As DiscountTable In DiscountTables
                ' A table is reassigned only when its key is missing, the new key is Nothing, or
                ' the Ids differ. For example, setting a key with Id A skips a table already
                ' holding Id A but updates tables with Id B or no key; setting Nothing clears
                ' every table's key.
                If table.SigningKey Is Nothing OrElse SigningKey Is Nothing OrElse table.SigningKey.Id <> SigningKey.Id Then
                    table.SigningKey = SigningKey
                End If
            Next
        End Set
    End Property

    Public Overrides Property Name As String Implements IDiscountSet.Name
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Property Description As String Implements IDiscountSet.Description, IDescription.Value
        Get
            ' Loads the source before reading so lazily loaded attributes are present; the setter
            ' goes through the tracker so the change counts toward IsModified.
            LoadSource()
            Return mDescription
        End Get
        Set(value As String)
            mPropertiesTracker.SetValue(mDescription, value)
        End Set
    End Property

    Public Property Table As String Implements IDiscountSet.Table, IInflationTableName.Value
        Get
            LoadSource()
            Return mTable
        End Get
        Set(value As String)
            mPropertiesTracker.SetValue(mTable, value)
        End Set
    End Property

    Public Property Revision As DateTime Implements IDiscountSet.Revision, IRevision.Value
        Get
            LoadSource()
            Return mRevision
        End Get
        Set(value As DateTime)
            mPropertiesTracker.SetValue(mRevision, value)
        End Set
    End Property

    Public ReadOnly Property DiscountTables As DiscountTableCollection Implements IDiscountSet.DiscountTables
        Get
            ' Loads with the same False, True pair that DiscountTable.Copy uses before reading a
            ' table, so the collection is populated before it is handed out.
            LoadSource(False, True)
            Return mDiscountTables
        End Get
    End Property

    Public Overrides ReadOnly Property IsModified As Boolean Implements IDiscountSet.IsModified
        Get
            ' Reports a change if any contained table was modified (AggregatesTracker from the
            ' base) or if any of this set's own tracked properties changed.
            Return (AggregatesTracker.HasModifiedItems OrElse mPropertiesTracker.HasModifiedValues)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesTracker As Util.Events.PropertiesTracker
        Get
            Return mPropertiesTracker
        End Get
    End Property
#End Region

#Region "Inheritance"
    ''' <summary>
    ''' Element names the base uses for set XML; DiscountTable.SetXml independently expects
    ''' "discount-table" as its root, so the two must stay in agreement.
    ''' </summary>
    Protected Overrides ReadOnly Property XmlRootElementName As String
        Get
            Return "discount-tables"
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlItemElementName As String
        Get
            Return "discount-table"
        End Get
    End Property

    ''' <summary>
    ''' The base copies the shared state first. The discount-specific fields are copied only when
    ''' the source is a DiscountSet; any other InflationSet leaves them unchanged.
    ''' </summary>
    Public Overrides Sub Copy(inflationSet As InflationSet)
        MyBase.Copy(inflationSet)
        If TypeOf inflationSet Is DiscountSet Then
            Dim other As DiscountSet = DirectCast(inflationSet, DiscountSet)
            mIsSystem = other.IsSystem
            ' Reads go through the other set's getters, which load its source first; the values
            ' are assigned to fields directly, bypassing the tracker.
            mDescription = other.Description
            mTable = other.Table
            mRevision = other.Revision
        End If
    End Sub

    Public Overrides Sub Commit() Implements IDiscountSet.Commit
        MyBase.Commit()
    End Sub

    Protected Overrides Function GetAttributes() As Util.Xml.AttributesCollection
        ' Adds this set's values to the base attributes. It reads the fields rather than the
        ' getters, so it does not itself trigger a load.
        Dim attributes As Util.Xml.AttributesCollection = MyBase.GetAttributes()
        attributes.Set("description", mDescription, True)
        attributes.Set("table", mTable, True)
        attributes.Set("revision", mRevision, True)
        Return attributes
    End Function

    Protected Overrides Sub SetAttributes(attributes As Util.Xml.AttributesCollection)
        MyBase.SetAttributes(attributes)
        mDescription = attributes("description")
        mTable = attributes("table")
        ' A missing revision falls back to DateTime.MinValue, the same value Clear leaves behind.
        mRevision = attributes.Item("revision", DateTime.MinValue)
    End Sub

    Protected Overrides Sub Clear()
        MyBase.Clear()
        mDescription = Nothing
        mTable = Nothing
        ' Nothing for a DateTime yields DateTime.MinValue, matching the fallback used when the
        ' revision attribute is absent.
        mRevision = Nothing
    End Sub

    Protected Overrides Function ItemFactory(xmlString As String) As InflationData
        ' The new table receives this set's collection so it can later find its owner through
        ' GetOwner.
        Return New DiscountTable(mDiscountTables, xmlString)
    End Function

    Protected Overrides Function ItemClone(data As InflationData) As InflationData
        If TypeOf data Is DiscountTable Then
            ' The clone is given no collection, so it is detached from this set; input that is not
            ' a DiscountTable falls through and returns Nothing.
            Return New DiscountTable(Nothing, DirectCast(data, DiscountTable))
        End If
    End Function

    Protected Overrides Sub AddItem(data As InflationData)
        If TypeOf data Is DiscountTable Then
            ' Items of any other InflationData type are silently ignored.
            mDiscountTables.Add(DirectCast(data, DiscountTable))
        End If
    End Sub

    Protected Overrides Function FindItem(items As ICollection, data As InflationData) As InflationData
        If TypeOf data Is DiscountTable Then
            ' Matching is by effective year alone, returning the first table with that year or
            ' Nothing.
            Return DiscountTable.Find(items, DirectCast(data, DiscountTable).EffectiveYear)
        End If
    End Function

    Protected Overrides Function GetItemCollection() As ICollection
        ' Creates the collection lazily with this set as owner, so callers always get the same
        ' instance afterwards.
        If mDiscountTables Is Nothing Then mDiscountTables = New DiscountTableCollection(Me)
        Return mDiscountTables
    End Function

    Protected Overrides Sub ClearItems()
        ' Empties the existing collection rather than replacing it, so references already handed
        ' out stay valid.
        If mDiscountTables IsNot Nothing Then
            mDiscountTables.Clear()
        End If
    End Sub
#End Region

#Region "IDisposable Pattern"
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' References are dropped only on managed disposal, before the base performs its own
        ' cleanup.
        If disposing Then
            mDiscountTables = Nothing
            mLibrary = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
#End Region

#Region "DiscountRatesCollection"
''' <summary>
''' Represents a collection of <see cref="DiscountRates">Discount Rates</see>
''' in a <see cref="DiscountTable">Discount Table</see>.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("DE6CC428-4ECE-4AE2-A5FC-4D3033B7D2A4")>
Public Class DiscountRatesCollection
    Inherits Util.Collections.GenericCollection(Of DiscountRates)
    Implements IDiscountRatesCollection

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(items As IEnumerable)
        MyBase.New(items)
    End Sub

    Public Overloads Overrides ReadOnly Property Item(index As Integer) As DiscountRates Implements IDiscountRatesCollection.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Count As Integer Implements IDiscountRatesCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Overloads Overrides Function Add(rates As DiscountRates) As Integer Implements IDiscountRatesCollection.Add
        Return MyBase.Add(rates)
    End Function

    Public Overloads Overrides Function Remove(rates As DiscountRates) As Integer Implements IDiscountRatesCollection.Remove
        Return MyBase.Remove(rates)
    End Function

    Public Overloads Overrides Function RemoveAt(index As Integer) As DiscountRates Implements IDiscountRatesCollection.RemoveAt
        Return MyBase.RemoveAt(index)
    End Function

    Public Overloads Overrides Sub Clear() Implements IDiscountRatesCollection.Clear
        MyBase.Clear()
    End Sub

    Public Shadows Function IndexOf(rates As DiscountRates) As Integer Implements IDiscountRatesCollection.IndexOf
        Return MyBase.IndexOf(rates)
    End Function

    ''' <summary>
    ''' Returns the first row whose Years equals the argument, or Nothing when no row matches or the
    ''' collection is empty.
    ''' </summary>
    Public Function Find(years As Int16) As DiscountRates Implements IDiscountRatesCollection.Find
        For Each rates As DiscountRates In Me
            If rates.Years = years Then Return rates
        Next
    End Function

End Class
#End Region

#Region "InflationRates"
''' <summary>
''' Represents a single row of inflation rates for a specific year and inflation calculation type.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("CADE477B-3341-45AD-BD57-8E78AEB765FC")>
Public Class InflationRates
    Inherits Util.Events.ModifiedObjectBase
    Implements IInflationRates

#Region "Fields"
    ''' <summary>
    ''' Changes made through SetValue are recorded here and reported through the OnModified callback
    ''' of this object.
    ''' </summary>
    Private mPropertiesTracker As New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
    Private mYear As Int16
    ''' <summary>
    ''' NaN marks a rate that has not been given; the constructor taking a year leaves all three
    ''' rates as NaN.
    ''' </summary>
    Private mEscalation As Double = Double.NaN
    Private mCompound As Double = Double.NaN
    Private mComposite As Double = Double.NaN
#End Region

#Region "Constructors"
    Public Sub New(year As Int16)
        mYear = year
    End Sub

    Public Sub New(attributes As Util.Xml.AttributesCollection)
        ' A missing year becomes 0, and missing rates stay NaN; the ranges accept any Int16 or any
        ' Double value.
        mYear = attributes.Item("year", CShort(0), Short.MinValue, Short.MaxValue)
        mEscalation = attributes.Item("escalation", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
        mCompound = attributes.Item("compound", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
        mComposite = attributes.Item("composite", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
    End Sub
#End Region

#Region "Properties"
    Public Property Year As Int16 Implements IInflationRates.Year
        Get
            Return mYear
        End Get
        Set(value As Int16)
            mPropertiesTracker.SetValue(mYear, value)
        End Set
    End Property

    Public Property Escalation As Double Implements IInflationRates.Escalation
        Get
            Return mEscalation
        End Get
        Set(value As Double)
            mPropertiesTracker.SetValue(mEscalation, value)
        End Set
    End Property

    Public Property Compound As Double Implements IInflationRates.Compound
        Get
            Return mCompound
        End Get
        Set(value As Double)
            mPropertiesTracker.SetValue(mCompound, value)
        End Set
    End Property

    Public Property Composite As Double Implements IInflationRates.Composite
        Get
            Return mComposite
        End Get
        Set(value As Double)
            mPropertiesTracker.SetValue(mComposite, value)
        End Set
    End Property
#End Region

#Region "Inheritance"
    Public Overrides ReadOnly Property IsModified As Boolean Implements IInflationRates.IsModified
        Get
            Return mPropertiesTracker.HasModifiedValues
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesTracker As Util.Events.PropertiesTracker
        Get
            Return mPropertiesTracker
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds a fresh attribute set with the year and all three rates.
    ''' </summary>
    Friend Function GetAttributes() As Util.Xml.AttributesCollection
        Dim attributes As New Util.Xml.AttributesCollection
        attributes.Set("year", mYear, False, Short.MinValue, Int16.MaxValue)
        attributes.Set("escalation", mEscalation, True, Double.NegativeInfinity, Double.PositiveInfinity)
        attributes.Set("compound", mCompound, True, Double.NegativeInfinity, Double.PositiveInfinity)
        attributes.Set("composite", mComposite, True, Double.NegativeInfinity, Double.PositiveInfinity)
        Return attributes
    End Function

End Class
#End Region

#Region "DiscountTable"
''' <summary>
''' Represents a set of discount rates.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("C5334E77-4E02-4031-B4F2-D072F77D5553")>
Partial Public Class DiscountTable

    Inherits InflationData
    Implements IDiscountTable, IRevision

#Region "Fields"
    ''' <summary>
    ''' The effective year is the key used by Find, FindItem and the closest-match search in
    ''' DiscountTableCollection.
    ''' </summary>
    Private mEffectiveYear As Int16
    Private mRevision As DateTime
    Private mDiscountRates As DiscountRatesCollection
    Private mPropertiesTracker As Util.Events.PropertiesTracker
    Private mAggregatesTracker As Util.Events.AggregatesTracker
    ''' <summary>
    ''' The owning collection, assigned through the Collection property and read by GetOwner.
    ''' </summary>
    Private mCollection As Util.Collections.GenericCollection(Of DiscountTable)
    ''' <summary>
    ''' Set by Copy so a copied table reports itself modified, because SetXml loads with tracking
    ''' suspended and would otherwise leave it looking unchanged.
    ''' </summary>
    Private mForceModified As Boolean
#End Region

#Region "Methods"
    Public Shared Function Find(
                discountTables As ICollection,
                attributes As Util.Xml.AttributesCollection
            ) As DiscountTable
        ' Reads effective-year from the attributes, treating a missing value as 0, then searches
        ' by that year.
        Return Find(discountTables, attributes.Item("effective-year", CShort(0), Short.MinValue, Short.MaxValue))
    End Function

    ''' <summary>
    ''' Returns the first table with the given year, or Nothing when the collection is Nothing or no
    ''' table matches.
    ''' </summary>
    Public Shared Function Find(discountTables As ICollection, year As Int16) As DiscountTable
        If discountTables IsNot Nothing Then
            For Each table As DiscountTable In discountTables
                If table.EffectiveYear = year Then Return table
            Next
        End If
    End Function
#End Region

#Region "Properties"
    Public Property EffectiveYear As Int16 Implements IDiscountTable.EffectiveYear
        Get
            Return mEffectiveYear
        End Get
        Set(value As Int16)
            mPropertiesTracker.SetValue(mEffectiveYear, value)
        End Set
    End Property

    Public Property Revision As DateTime Implements IDiscountTable.Revision, IRevision.Value
        Get
            Return mRevision
        End Get
        Set(value As DateTime)
            mPropertiesTracker.SetValue(mRevision, value)
        End Set
    End Property

    Public ReadOnly Property DiscountRates As DiscountRatesCollection Implements IDiscountTable.DiscountRates
        Get
            Return mDiscountRates
        End Get
    End Property

    Public Overrides ReadOnly Property IsModified As Boolean Implements IDiscountTable.IsModified
        Get
            ' A table counts as modified when forced by Copy, when its own properties changed, or
            ' when its rate rows changed.
            Return (mForceModified OrElse mPropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems)
        End Get
    End Property

    Public ReadOnly Property IsSigned As Boolean Implements IDiscountTable.IsSigned
        Get
            ' A table with any pending change is reported unsigned without checking; otherwise it
            ' needs an attached signature that verifies against
            ' AceitLibrarian.SignatureVerificationKey.
            If Not IsModified Then
                Dim currentSignature As Util.Xml.SignatureBase = MyBase.Signature
                If currentSignature IsNot Nothing AndAlso currentSignature.Verify(AceitLibrarian.SignatureVerificationKey) Then Return True
            End If
            Return False
        End Get
    End Property

    Public Overrides Property Collection As ICollection
        Get
            Return mCollection
        End Get
        Set(value As ICollection)
            ' Only a GenericCollection of DiscountTable is accepted; a value of any other type
            ' leaves the previous collection in place.
            If TypeOf value Is Util.Collections.GenericCollection(Of DiscountTable) Then
                mCollection = DirectCast(value, Util.Collections.GenericCollection(Of DiscountTable))
            End If
        End Set
    End Property

    Protected Overrides ReadOnly Property PropertiesTracker As Util.Events.PropertiesTracker
        Get
            Return mPropertiesTracker
        End Get
    End Property

    Protected Overrides ReadOnly Property AggregatesTracker As Util.Events.AggregatesTracker
        Get
            Return mAggregatesTracker
        End Get
    End Property
#End Region

#Region "Inheritance"
    Public Overrides Sub SetXml(xmlString As String)
        ' Tracking is suspended so that loading is not seen as an edit, and Clear resets the year,
        ' revision and rows so the new XML replaces the old state rather than merging with it.
        SuspendModificationTracking()
        Clear()
        Dim xmlReader As New Util.Xml.ElementReader(xmlString)
        Try
            While xmlReader.Read
                ' The root element (no parent) supplies the attributes; each discount-rates child
                ' becomes one row, added in document order.
                If xmlReader.CurrentElement = "discount-table" AndAlso xmlReader.ParentElement = String.Empty Then
                    SetAttributes(xmlReader.GetAttributes)
                ElseIf xmlReader.CurrentElement = "discount-rates" AndAlso xmlReader.ParentElement = "discount-table" Then
                    mDiscountRates.Add(New DiscountRates(xmlReader.GetAttributes))
                ElseIf xmlReader.CurrentElement = "Signature" AndAlso xmlReader.ParentElement = "discount-table" Then
                    ' The whole XML string is passed when attaching the signature, not just the
                    ' Signature fragment.
                    AttachSignature(xmlString)
                    ' Skips the signature's subtree so that its inner elements are not visited by
                    ' the loop.
                    xmlReader.ReadOuterXml()
                End If
            End While
        Finally
            ' Runs even if parsing throws, so the reader is released and tracking is always
            ' resumed.
            If xmlReader IsNot Nothing Then xmlReader.Dispose()
            ResumeModificationTracking()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsigned XML string representing the <see cref="DiscountTable">Discount Table</see>.
    ''' </summary>
    Public Overrides Function GetUnsignedXml() As String
        ' Writes the root with effective-year (and revision when set), followed by one
        ' discount-rates element per row; no signature and no XML declaration are emitted.
        Dim output As New IO.StringWriter
        Dim xmlw As New Xml.XmlTextWriter(output)
        xmlw.Formatting = Xml.Formatting.Indented

        xmlw.WriteStartElement("discount-table")
        GetAttributes.Write(xmlw)

        ' When rows are missing or empty, the output is just the root element with its attributes.
        If mDiscountRates IsNot Nothing AndAlso mDiscountRates.Count > 0 Then
            For Each rates As DiscountRates In mDiscountRates
                xmlw.WriteStartElement("discount-rates")
                rates.GetAttributes.Write(xmlw)
                xmlw.WriteEndElement()
            Next
        End If

        'end "discount-table"
        xmlw.WriteEndElement()

        Return output.ToString()
    End Function

    Public Overrides Sub BeginUpdate() Implements IDiscountTable.BeginUpdate
        MyBase.BeginUpdate()
        'Note: do not call SuspendModificationTracking or ResumeModificationTracking here
    End Sub

    Public Overrides Sub EndUpdate() Implements IDiscountTable.EndUpdate
        MyBase.EndUpdate()
        'Note: do not call SuspendModificationTracking or ResumeModificationTracking here
    End Sub

    ''' <summary>
    ''' Builds a grid with the first column holding the labels "Years" and each DiscountRateEnum
    ''' name, plus one column per rates row headed "{n}-Year". For example, 3 rows and 2 enum values
    ''' give 4 columns by 3 rows.
    ''' </summary>
    Public Overloads Function Display() As Boolean Implements IDiscountTable.Display
        Dim matrix As New Util.Matrix(Of String)
        matrix.ColumnCount = 1 + mDiscountRates.Count
        Dim rateEnums As DiscountRateEnum() = Util.Enum.GetValues(Of DiscountRateEnum)
        matrix.RowCount = 1 + rateEnums.Length
        Dim R As Int32 = 0
        Dim C As Int32 = 0
        matrix.Value(R, C) = "Years"
        For Each rateEnum As DiscountRateEnum In rateEnums
            R += 1
            matrix.Value(R, C) = rateEnum.ToString
        Next
        For Each rates As DiscountRates In mDiscountRates
            R = 0
            C += 1
            matrix.Value(R, C) = String.Format("{0}-Year", rates.Years)
            For Each rateEnum As DiscountRateEnum In rateEnums
                R += 1
                ' Each cell is the rate for that enum value, converted to text by
                ' Util.Convert.ToString.
                matrix.Value(R, C) = Util.Convert.ToString(rates.Rate(rateEnum))
            Next
        Next

        ' This fixed title is used unless the table's collection is owned by a DiscountSet, in
        ' which case the set's name replaces it.
        Dim textName As String = "OMB Circular A-94"
        Dim owner As DiscountSet = GetOwner(Of DiscountSet)()
        If owner IsNot Nothing Then
            textName = owner.Name
        End If
        ' The placeholders are swapped so the year comes first: a year of 2020 and an owner named
        ' X give "2020 Discount Rates for X".
        Dim caption As String = String.Format("{1} Discount Rates for {0}", textName, mEffectiveYear)
        Dim additionalText As String =
            "Nominal Discount Rates: A forecast of nominal or market interest rates for calendar year {0} based on the economic assumptions for the {1} Budget. These nominal rates are to be used for discounting nominal flows, which are often encountered in lease-purchase analysis." &
            vbNewLine & vbNewLine &
            "Real Discount Rates: A forecast of real interest rates from which the inflation premium has been removed and based on the economic assumptions from the {1} Budget. These real rates are to be used for discounting constant-dollar flows, as is often required in cost-effectiveness analysis." &
            vbNewLine & vbNewLine &
            "Analyses of programs with terms different from those presented above may use a linear interpolation. For example, a four-year project can be evaluated with a rate equal to the average of the three-year and five-year rates. Programs with durations longer than 30 years may use the 30-year interest rate."

        ' In the explanatory text, {0} receives the effective year and {1} the following year, so
        ' 2020 produces calendar year 2020 and the 2021 Budget. The form is disposed after the
        ' modal dialog closes, and the method always returns True.
        Dim form As New Util.Forms.MatrixForm(Of String)(New System.Drawing.Size(800, 300), caption, matrix, String.Format(additionalText, mEffectiveYear, mEffectiveYear + 1))
        form.HeaderColumnCount = 1
        form.HeaderRowCount = 1
        form.ShowDialog()
        form.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' A Nothing source is ignored. Otherwise the source is loaded first so that GetXml has its
    ''' content, and SetXml then replaces all of this table's state.
    ''' </summary>
    Public Sub Copy(discountTable As DiscountTable)
        If discountTable IsNot Nothing Then
            discountTable.LoadSource(False, True)
            SetXml(discountTable.GetXml)
            mForceModified = True
        End If
    End Sub

    Public Overrides Function Clone() As InflationData
        ' Passes Nothing as the collection, as ItemClone does, so the copy belongs to no set.
        Return New DiscountTable(Nothing, Me)
    End Function

    ''' <summary>
    ''' Returns the owner of the containing collection when it is of type T, and the default of T
    ''' when there is no collection or the owner has another type.
    ''' </summary>
    Public Function GetOwner(Of T)() As T
        If mCollection IsNot Nothing Then
            Dim owner As Object = mCollection.Owner
            If TypeOf owner Is T Then Return DirectCast(owner, T)
        End If
    End Function

    Protected Overrides Function OnLoadingSource(reloading As Boolean, deep As Boolean) As Boolean
        ' Always requests a deep load, whatever the caller passed for deep.
        Return MyBase.OnLoadingSource(reloading, True)
    End Function

    Private Function GetAttributes() As Util.Xml.AttributesCollection
        Dim attributes As New Util.Xml.AttributesCollection
        attributes.Set("effective-year", mEffectiveYear, False, Short.MinValue, Short.MaxValue)
        ' The revision is written only when it differs from DateTime.MinValue, the value
        ' SetAttributes substitutes when the attribute is absent, so an unset revision round-trips
        ' unchanged.
        If mRevision <> Nothing Then
            attributes.Set("revision", mRevision, True)
        End If
        Return attributes
    End Function

    Private Sub SetAttributes(attributes As Util.Xml.AttributesCollection)
        mEffectiveYear = attributes.Item("effective-year", CShort(0), Short.MinValue, Short.MaxValue)
        mRevision = attributes.Item("revision", DateTime.MinValue)
    End Sub

    Private Sub Clear()
        ' Resets the year to 0 and the revision to DateTime.MinValue, then empties the rows while
        ' keeping the collection object.
        mEffectiveYear = Nothing
        mRevision = Nothing
        mDiscountRates.Clear()
    End Sub
#End Region

#Region "IDisposable Pattern"
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' On managed disposal, detaches from the owning collection, disposes the rows and resets
        ' the fields before the base cleans up.
        If disposing Then
            mCollection = Nothing
            mDiscountRates.Dispose()
            Clear()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
#End Region

#Region "DiscountTableCollection"
''' <summary>
''' Represents a collection of <see cref="DiscountTable">Discount Tables</see> in an InflationSet.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("A41C5033-3F97-4BEE-BAF4-7F6320273487")>
Public Class DiscountTableCollection
    Inherits Util.Collections.GenericCollection(Of DiscountTable)
    Implements IDiscountTableCollection

    ''' <summary>
    ''' The owner can be an InflationTable or a DiscountSet; only the second is found by
    ''' DiscountTable.GetOwner(Of DiscountSet).
    ''' </summary>
    Public Sub New(owner As InflationTable)
        MyBase.New(owner)
    End Sub

    Public Sub New(owner As DiscountSet)
        MyBase.New(owner)
    End Sub

    Public Overloads Overrides ReadOnly Property Item(index As Integer) As DiscountTable Implements IDiscountTableCollection.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Count As Integer Implements IDiscountTableCollection.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Overloads Overrides Function Add(DiscountTable As DiscountTable) As Integer Implements IDiscountTableCollection.Add
        Return MyBase.Add(DiscountTable)
    End Function

    Public Overloads Overrides Function Remove(DiscountTable As DiscountTable) As Integer Implements IDiscountTableCollection.Remove
        Return MyBase.Remove(DiscountTable)
    End Function

    Public Overloads Overrides Function RemoveAt(index As Integer) As DiscountTable Implements IDiscountTableCollection.RemoveAt
        Return MyBase.RemoveAt(index)
    End Function

    Public Overloads Overrides Sub Clear() Implements IDiscountTableCollection.Clear
        MyBase.Clear()
    End Sub

    Public Shadows Function IndexOf(discountTable As DiscountTable) As Integer Implements IDiscountTableCollection.IndexOf
        Return MyBase.IndexOf(discountTable)
    End Function

    ''' <summary>
    ''' Without closestMatch this is an exact lookup that returns Nothing on a miss. With
    ''' closestMatch, an exact year is returned at once; otherwise the nearest year wins and ties go
    ''' to the earlier year. For example, tables 2018 and 2022 searched for 2020 return 2018, and
    ''' searched for 2021 return 2022. An empty collection returns Nothing.
    ''' </summary>
    Public Function Find(year As Int16, Optional closestMatch As Boolean = False) As DiscountTable Implements IDiscountTableCollection.Find
        Dim closest As DiscountTable = Nothing
        If Not closestMatch Then
            Return DiscountTable.Find(Me, year)
        Else
            For Each table As DiscountTable In Me
                If table.EffectiveYear = year Then
                    Return table
                Else
                    If closest Is Nothing Then
                        closest = table
                    Else
                        ' d1 is the current table's distance minus the best distance so far, so a
                        ' negative value means the current table is nearer and zero means a tie.
                        Dim d1 As Int16 = CShort(Math.Abs(table.EffectiveYear - year) - Math.Abs(closest.EffectiveYear - year))
                        If d1 < 0 Then
                            closest = table
                        ElseIf d1 = 0 Then
                            If table.EffectiveYear < closest.EffectiveYear Then
                                closest = table
                            End If
                        End If
                    End If
                End If
            Next
            Return closest
        End If
    End Function

End Class
#End Region

#Region "Librarian"
''' <summary>
''' Provides a starting point for accessing Inflation objects.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("603F4F03-64CB-4177-A988-975A422A37DE")>
Public Class InflationLibrarian
    Implements IInflationLibrarian

    ''' <summary>
    ''' Each call builds a new collection from the provider, passing toDepth and searchAncestors
    ''' through unchanged; GetInflationTables does the same for tables.
    ''' </summary>
    Public Function GetInflationSets(
                    librariesProvider As ILibrariesProvider,
                    toDepth As Integer,
                    searchAncestors As Boolean
                ) As InflationSetCollection Implements IInflationLibrarian.GetInflationSets
        Return New InflationSetCollection(librariesProvider, toDepth, searchAncestors)
    End Function

    Public Function GetInflationTables(
                    librariesProvider As ILibrariesProvider,
                    toDepth As Integer,
                    searchAncestors As Boolean
                ) As InflationTableCollection Implements IInflationLibrarian.GetInflationTables
        Return New InflationTableCollection(librariesProvider, toDepth, searchAncestors)
    End Function

End Class
#End Region

End Namespace
