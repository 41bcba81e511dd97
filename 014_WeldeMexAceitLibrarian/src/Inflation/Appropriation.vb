Option Compare Text

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Xml
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

	''' <summary>Represents a particular Appropriation.</summary>
	<Guid("A1628575-0C55-4B8A-B65F-15384D23C827"), _
	ComVisible(True)> _
	Public Class Appropriation
	Inherits InflationData
	Implements IAppropriation, IRevision


		' Member variable declarations.

		Private mCode As Integer
		Private mTerm As String
		Private mName As String
		Private mAgency As String
		Private mBaseYear As Short
		Private mCurrency As String
		Private mPhase As String
		Private mCalculateCompoundRates As TriState = TriState.Default
		Private mCompositeRatesMethod As CompositeRateMethodEnum = CompositeRateMethodEnum.DirectRates
		Private mRevision As Date = Date.MinValue
		Private mSourceCode As String
		Private mSourceDescription As String
		Private mIsFiscal As Boolean
		Private mStartMonth As Short
		''' <summary>
		''' NaN marks an annual escalation that has not been set.
		''' </summary>
		Private mAnnualEscalation As Double = Double.NaN
		Private mOutlayRates As New OutlayRatesCollection
		Private mInflationRates As New InflationRatesCollection

		Private mRateCache As New AppropriationRatesCache(Me, True)
		Private mRequiresCacheReset As Boolean = False

		Private mPropertiesTracker As PropertiesTracker
		Private mAggregatesTracker As AggregatesTracker

		Private mCollection As GenericCollection(Of Appropriation)

		Private mForceModified As Boolean


		' Public static members.

		''' <summary>Gets the appropriation corresponding to the specified name, term,
		''' and code attributes from <paramref name="appropriations">appropriations</paramref>,
		''' or returns null/Nothing if not found.</summary>
		Public Shared Function Find(ByVal appropriations As ICollection, ByVal attributes As AttributesCollection) As Appropriation

			' The code attribute defaults to 0 when absent.
			Return Find(appropriations, attributes("name"), attributes("term"), attributes("code", 0, Integer.MinValue, Integer.MaxValue))

		End Function

		''' <summary>Gets the appropriation corresponding to the specified name, term,
		''' and code values from <paramref name="appropriations">appropriations</paramref>,
		''' or returns null/Nothing if not found.</summary>
		Public Shared Function Find(ByVal appropriations As ICollection, ByVal name As String, ByVal term As String, ByVal code As Integer) As Appropriation

			Dim e As IEnumerator

			If appropriations IsNot Nothing Then
				Try
					e = appropriations.GetEnumerator
					Do While e.MoveNext
						Dim appropriation As Appropriation = e.Current
						If appropriation IsNot Nothing _
							AndAlso appropriation.Name = name _
							AndAlso appropriation.Term = term _
							AndAlso appropriation.Code = code Then
							Return appropriation
						End If
					Loop
				Finally
					' A non-generic IEnumerator need not be disposable, but enumerators of generic
					' collections are, so disposal is checked at run time.
					If (TypeOf e Is IDisposable) Then
						DirectCast(e, IDisposable).Dispose()
					End If
				End Try
			End If

		End Function

		''' <summary>Gets the appropriation corresponding to the specified code
		''' from <paramref name="appropriations">appropriations</paramref>,
		''' or returns null/Nothing if not found.</summary>
		Public Shared Function Find(ByVal appropriations As ICollection, ByVal code As Integer) As Appropriation

			Dim e As IEnumerator

			If appropriations IsNot Nothing Then
				Try
					e = appropriations.GetEnumerator
					Do While e.MoveNext
						Dim appropriation As Appropriation = e.Current
						If appropriation.Code = code Then
							Return appropriation
						End If
					Loop
				Finally
					If TypeOf e Is IDisposable Then
						DirectCast(e, IDisposable).Dispose()
					End If
				End Try
			End If

		End Function

		''' <summary>Gets the appropriation corresponding to the specified term
		''' from <paramref name="appropriations">appropriations</paramref>,
		''' or returns null/Nothing if not found.</summary>
		Public Shared Function Find(ByVal appropriations As ICollection, ByVal term As String) As Appropriation

			Dim e As IEnumerator

			If appropriations IsNot Nothing Then
				Try
					e = appropriations.GetEnumerator
					Do While e.MoveNext
						Dim appropriation As Appropriation = e.Current
						' Case-insensitive under Option Compare Text; the first matching term
						' wins.
						If appropriation.Term = term Then
							Return appropriation
						End If
					Loop
				Finally
					If TypeOf e Is IDisposable Then
						DirectCast(e, IDisposable).Dispose()
					End If
				End Try
			End If

		End Function

		''' <summary>Gets the appropriation corresponding to the specified id
		''' from <paramref name="appropriations">appropriations</paramref>,
		''' where specifies id/type, and returns null/Nothing if not found.</summary>
		Public Shared Function Find(ByVal appropriations As ICollection, ByVal id As String, ByRef type As AppropriationTypeEnum) As Appropriation

			If appropriations IsNot Nothing Then
				Dim intValue As Integer = 0
				Dim intType As AppropriationTypeEnum = AppropriationTypeEnum.Unknown

				' With Unknown, a numeric id is searched only as a code, never as a term. A
				' non-numeric, non-empty id is searched as a term. With Code, an unparseable id
				' throws ArgumentException.
				If type = AppropriationTypeEnum.Unknown Or type = AppropriationTypeEnum.Code Then
					If Integer.TryParse(id, intValue) Then
						intType = AppropriationTypeEnum.Code
					ElseIf type = AppropriationTypeEnum.Unknown AndAlso Not id Is Nothing AndAlso id.Length > 0 Then
						intType = AppropriationTypeEnum.Term
					ElseIf type = AppropriationTypeEnum.Code Then
						Throw New ArgumentException("Unable to parse appropriation code")
					End If
				Else
					intType = type
				End If

				Dim appropriation As Appropriation
				If intType = AppropriationTypeEnum.Code Then
					appropriation = Find(appropriations, intValue)
				ElseIf intType = AppropriationTypeEnum.Term Then
					appropriation = Find(appropriations, id)
				End If

				' The ByRef type is written back when a match is found or the caller passed
				' Unknown. Unknown with a Nothing or empty id stays Unknown and returns Nothing.
				If Not appropriation Is Nothing OrElse type = AppropriationTypeEnum.Unknown Then
					If Not type = intType Then type = intType
				End If

				Return appropriation
			End If

		End Function


		' Constructors.

		''' <summary>Creates a new instance of this class.</summary>
		Public Sub New()
			' Instance field initializers, including the rate collections and mRateCache, run only
			' after this base call returns, so anything the base constructor calls on this
			' instance sees those fields as Nothing.
			MyBase.New(Nothing)
			' The trackers are built before Copy or SetXml runs, so the PropertiesTracker and
			' AggregatesTracker overrides do not return Nothing during loading.
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
		End Sub

		''' <summary>Creates a new instance of this class contained within <paramref name="collection">collection</paramref>.</summary>
		Public Sub New(ByVal collection As GenericCollection(Of Appropriation))
			MyBase.New(collection)
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
		End Sub

		''' <summary>Creates a new instance of this class as a copy of <paramref name="appropriation">appropriation</paramref>,
		''' and contained within <paramref name="collection">collection</paramref>.</summary>
		Public Sub New(ByVal collection As GenericCollection(Of Appropriation), ByVal appropriation As Appropriation)
			MyBase.New(collection)
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
			Copy(appropriation)
		End Sub

		''' <summary>Creates a new instance of this class as specified within <paramref name="source">source</paramref>,
		''' and contained within <paramref name="collection">collection</paramref>.</summary>
		Public Sub New(ByVal collection As GenericCollection(Of Appropriation), ByVal source As SourceBase)
			MyBase.New(collection, source)
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
		End Sub

		''' <summary>Creates a new instance of this class as specified within <paramref name="xmlString">xmlString</paramref>,
		''' and contained within <paramref name="collection">collection</paramref>.</summary>
		Public Sub New(ByVal collection As GenericCollection(Of Appropriation), ByVal xmlString As String)
			MyBase.New(collection)
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
			SetXml(xmlString)
		End Sub

		''' <summary>Creates a new instance of this class as part of a new fiscal Appropriation Set.</summary>
		Public Sub New(ByVal appropriationSet As AppropriationSet)
			MyBase.New(appropriationSet.Appropriations)
			mPropertiesTracker = New PropertiesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified))
			mAggregatesTracker = New AggregatesTracker(Me, New ModifiedEventDelegate(AddressOf OnModified), mOutlayRates, mInflationRates)
			' Non-fiscal sets leave IsFiscal False and StartMonth zero.
			If appropriationSet.IsFiscal Then mIsFiscal = True : mStartMonth = appropriationSet.StartMonth
		End Sub


		' Public properties.

		''' <summary>Gets or sets the appropriation name.</summary>
		Public Property Name() As String Implements IAppropriation.Name
			Get
				Return mName
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mName, value)
			End Set
		End Property

		''' <summary>Gets or sets the code (or equivalents) used to phase the appropriation within an
		''' Appropriation Set.</summary>
		Public Property Code() As Integer Implements IAppropriation.Code
			Get
				Return mCode
			End Get
			Set(ByVal value As Integer)
				mPropertiesTracker.SetValue(mCode, value)
			End Set
		End Property

		''' <summary>Gets or sets the term used to refer to the appropriation.</summary>
		Public Property Term() As String Implements IAppropriation.Term
			Get
				Return mTerm
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mTerm, value)
			End Set
		End Property

		''' <summary>Gets or sets the year in which the constant-dollar values of this
		''' appropriation match the current-year dollars (i.e. inflation factor of one).</summary>
		Public Property BaseYear() As Short Implements IAppropriation.BaseYear
			Get
				Return mBaseYear
			End Get
			Set(ByVal value As Short)
				mPropertiesTracker.SetValue(mBaseYear, value)
			End Set
		End Property

		''' <summary>Returns whether the Appropriation Set is for a fiscal year instead of a calendar year.</summary>
		Public Property IsFiscal() As Boolean Implements IAppropriation.IsFiscal
			Get
				Return mIsFiscal
			End Get
			Set(ByVal value As Boolean)
				mPropertiesTracker.SetValue(mIsFiscal, value)
			End Set
		End Property

		''' <summary>Gets or set the month the fiscal year begins.</summary>
		Public Property StartMonth() As Short Implements IAppropriation.StartMonth
			Get
				Return mStartMonth
			End Get
			Set(ByVal value As Short)
				mPropertiesTracker.SetValue(mStartMonth, value)
			End Set
		End Property

		''' <summary>Gets or sets the revision date of this appropriation.</summary>
		Public Property Revision() As Date Implements IAppropriation.Revision, IRevision.Value
			Get
				Return mRevision
			End Get
			Set(ByVal value As Date)
				mPropertiesTracker.SetValue(mRevision, value)
			End Set
		End Property

		''' <summary>Gets or sets the compound annual escalation rate as a decimal (not as a percent).</summary>
		Public Property AnnualEscalation() As Double Implements IAppropriation.AnnualEscalation
			Get
				Return mAnnualEscalation
			End Get
			Set(ByVal value As Double)
				mPropertiesTracker.SetValue(mAnnualEscalation, value)
			End Set
		End Property

		''' <summary>Gets or sets the agency responsible for this appropriation.</summary>
		Public Property Agency() As String Implements IAppropriation.Agency
			Get
				Return mAgency
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mAgency, value)
			End Set
		End Property

		''' <summary>Gets or sets the currency in which the values within this appropriation are expressed.</summary>
		Public Property Currency() As String Implements IAppropriation.Currency
			Get
				Return mCurrency
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mCurrency, value)
			End Set
		End Property

		''' <summary>Gets or sets the source code used to derive primary rates.</summary>
		Public Property SourceCode() As String Implements IAppropriation.SourceCode
			Get
				Return mSourceCode
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mSourceCode, value)
			End Set
		End Property

		''' <summary>Gets or sets a description of the source used to derive primary rates.</summary>
		Public Property SourceDescription() As String Implements IAppropriation.SourceDescription
			Get
				Return mSourceDescription
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mSourceDescription, value)
			End Set
		End Property

		''' <summary>Gets or sets the life cycle phase of this appropriation.</summary>
		Public Property Phase() As String Implements IAppropriation.Phase
			Get
				Return mPhase
			End Get
			Set(ByVal value As String)
				mPropertiesTracker.SetValue(mPhase, value)
			End Set
		End Property

		''' <summary>Gets or sets the default value for whether to calculate compound rates
		''' from calendar-year rates.</summary>
		Public Property CalculateCompoundRates() As TriState Implements IAppropriation.CalculateCompoundRates
			Get
				Return mCalculateCompoundRates
			End Get
			Set(ByVal value As TriState)
				mPropertiesTracker.SetValue(mCalculateCompoundRates, value)
			End Set
		End Property

		''' <summary>Gets or sets the default value for how to calculate the composite rate
		''' from direct rates and indexed rates.</summary>
		Public Property CompositeRatesMethod() As CompositeRateMethodEnum Implements IAppropriation.CompositeRatesMethod
			Get
				Return mCompositeRatesMethod
			End Get
			Set(ByVal value As CompositeRateMethodEnum)
				Dim modified As Boolean
				' Unlike the other setters, this one assigns the field and raises the modified
				' event itself once SetValue reports a change. That event is what lets OnModified
				' reset the rate cache.
				If mPropertiesTracker.SetValue(mCompositeRatesMethod, value, modified) Then
					mCompositeRatesMethod = value
					mPropertiesTracker.FireModifiedEvent(modified)
				End If
			End Set
		End Property

		''' <summary>Gets the collection of outlay rates attached to this appropriation.</summary>
		Public ReadOnly Property OutlayRates() As OutlayRatesCollection Implements IAppropriation.OutlayRates
			Get
				Return mOutlayRates
			End Get
		End Property

		''' <summary>Gets the collection of inflation rates attached to this appropriation.</summary>
		Public ReadOnly Property InflationRates() As InflationRatesCollection Implements IAppropriation.InflationRates
			Get
				Return mInflationRates
			End Get
		End Property

		''' <summary>Gets the cache of calculated composite and compound inflation
		''' and outlay rates.</summary>
		Public ReadOnly Property RateCache() As AppropriationRatesCache Implements IAppropriation.RateCache
			Get
				Return mRateCache
			End Get
		End Property

		''' <summary>Returns whether this data object has been modified, or if any child
		''' items have been modified.</summary>
		Public Overrides ReadOnly Property IsModified() As Boolean Implements IAppropriation.IsModified
			Get
				' mForceModified is set only by Copy, so a copied appropriation reports modified
				' even though SetXml suspends tracking.
				Return mForceModified OrElse mPropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems
			End Get
		End Property

		''' <summary>Returns whether this data object (or descendants) is signed,
		''' is not modified, and has a valid signature.</summary>
		Public ReadOnly Property IsSigned() As Boolean Implements IAppropriation.IsSigned
			Get
				' Any modification makes this return False regardless of the stored signature. It
				' also returns False when there is no signature or verification fails.
				If Not IsModified Then
					Dim signature As SignatureBase = MyBase.Signature
					If signature IsNot Nothing Then
						If signature.Verify(AceitLibrarian.SignatureVerificationKey) Then Return True
					End If
				End If
			End Get
		End Property

		Public Overrides Property Collection() As ICollection
			Get
				Return mCollection
			End Get
			Set(ByVal value As ICollection)
				' Nothing or any other collection type is ignored, and the current owner
				' collection is kept.
				If TypeOf value Is GenericCollection(Of Appropriation) Then
					mCollection = DirectCast(value, GenericCollection(Of Appropriation))
				End If
			End Set
		End Property


		' Protected overriden properties.

		Protected Overrides ReadOnly Property PropertiesTracker() As PropertiesTracker
			Get
				Return mPropertiesTracker
			End Get
		End Property

		Protected Overrides ReadOnly Property AggregatesTracker() As AggregatesTracker
			Get
				Return mAggregatesTracker
			End Get
		End Property


		' Public overriden methods.

		''' <summary>Sets the XML value of this appropriation.</summary>
		Public Overrides Sub SetXml(ByVal xmlString As String)
			' Loading suspends tracking so reading XML does not mark the appropriation modified or
			' reset the cache for each field. The Finally block always resumes tracking, even when
			' parsing fails.
			SuspendModificationTracking()
			' Fields and both rate collections are emptied first, so values absent from the XML do
			' not survive from an earlier load.
			Clear()
			Try
				Using reader As ElementReader = New ElementReader(xmlString)
					Do While reader.Read

						' Only the root appropriation element supplies the attributes; a nested
						' element with the same name is not matched.
						If (reader.CurrentElement = "appropriation" AndAlso reader.ParentElement = String.Empty) Then
							SetAttributes(reader.GetAttributes)
						ElseIf reader.CurrentElement = "inflation-rates" _
								AndAlso reader.ParentElement = "inflation" Then
							mInflationRates.Add(New InflationRates(reader.GetAttributes))
						ElseIf reader.CurrentElement = "outlay-rates" _
								AndAlso reader.ParentElement = "outlay-profile" Then
							mOutlayRates.Add(New OutlayRates(reader.GetAttributes))
						ElseIf reader.CurrentElement = "Signature" _
								AndAlso reader.ParentElement = "appropriation" Then
							' The signature is attached from the whole XML string. ReadOuterXml
							' then skips the signature subtree so its children are not matched as
							' data.
							MyBase.AttachSignature(xmlString)
							reader.ReadOuterXml()
						End If
					Loop
				End Using
			Finally
				MyBase.ResumeModificationTracking()
			End Try
		End Sub

		''' <summary>Returns the Unsigned XML of this appropriation.</summary>
		Public Overrides Function GetUnsignedXml() As String

			Dim sw As New StringWriter()
			Dim xw As New XmlTextWriter(sw)
			xw.Formatting = Formatting.Indented

			xw.WriteStartElement("appropriation")

			GetAttributes.Write(xw)

			' Empty collections are left out of the XML entirely. The element names here must
			' match the ones SetXml looks for, or the rates will not load back.
			If Not mInflationRates Is Nothing AndAlso mInflationRates.Count > 0 Then
				xw.WriteStartElement("inflation")
				For Each rate As InflationRates In mInflationRates
					xw.WriteStartElement("inflation-rates")
					rate.GetAttributes.Write(xw)
					xw.WriteEndElement()
				Next
				xw.WriteEndElement()
			End If

			If Not mOutlayRates Is Nothing AndAlso mOutlayRates.Count > 0 Then
				xw.WriteStartElement("outlay-profile")
				For Each rate As OutlayRates In mOutlayRates
					xw.WriteStartElement("outlay-rates")
					rate.GetAttributes.Write(xw)
					xw.WriteEndElement()
				Next
				xw.WriteEndElement()
			End If

			xw.WriteEndElement()

			Return sw.ToString

		End Function


		' Public methods.

		Public Function Inflate(ByVal value As Double, ByVal fromYear As Short, ByVal toYear As Short, ByVal method As InflationMethodEnum) As Double Implements IAppropriation.Inflate

			' Ensure cache includes needed factors.
			mRateCache.Expand(fromYear, toYear)

			' Determine inflation rates.
			Dim vCum As Double = Double.NaN : Dim fCum As Double = Double.NaN
			Dim rate As Double
			' ByToBy divides compound by compound, and TyToTy divides composite by composite. For
			' example, compound rates of 1.10 in 2025 and 1.00 in 2020 turn 100 in 2020 into 110
			' in 2025. Any other method leaves both NaN, and the check below throws.
			Select Case method
				Case InflationMethodEnum.ByToBy
					vCum = mRateCache.CompoundRate(toYear)
					fCum = mRateCache.CompoundRate(fromYear)
				Case InflationMethodEnum.TyToBy
					vCum = mRateCache.CompoundRate(toYear)
					fCum = mRateCache.CompositeRate(fromYear)
				Case InflationMethodEnum.ByToTy
					vCum = mRateCache.CompositeRate(toYear)
					fCum = mRateCache.CompoundRate(fromYear)
				Case InflationMethodEnum.TyToTy
					vCum = mRateCache.CompositeRate(toYear)
					fCum = mRateCache.CompositeRate(fromYear)
			End Select

			' Both factors are checked before dividing so that a missing or zero rate fails with
			' the year named, rather than producing Infinity or NaN.
			If Not IsValidFactor(vCum) Then Throw New InflationFailureException("Cannot determine rate for " & toYear.ToString)
			If vCum = 0 Then Throw New InflationFailureException("Zero rate for " & toYear.ToString)
			If Not IsValidFactor(fCum) Then Throw New InflationFailureException("Cannot determine rate for " & fromYear.ToString)
			If fCum = 0 Then Throw New InflationFailureException("Zero rate for " & fromYear.ToString)

			' Determine inflation factor.
			rate = vCum / fCum

			' Determine new value.
			If rate <> 0 Then
				Inflate = value * rate
			Else
				Throw New InflationFailureException("Zero inflation factor")
			End If

		End Function

		''' <summary>Expends the specified <paramref name="values">values</paramref> over the profile of this
		''' appropriation according to specified relative values.</summary>
		''' <param name="values">Array of values to expend;
		''' values map to <see cref="BaseYear">this appropriation's base year</see>.</param>
		Public Function Expend(ByVal values() As Double) As Double()
			Return Expend(values, BaseYear, 0, False)
		End Function

		''' <summary>Expends the specified <paramref name="values">values</paramref>, which correspond to the
		''' specified <paramref name="baseYear">baseYear</paramref>, over the profile
		''' of this appropriation according to specified relative values.</summary>
		''' <param name="values">Array of values to expend; values map to <paramref name="baseYear">baseYear</paramref>.</param>
		''' <param name="baseYear">Year of the specified <paramref name="values">values</paramref>.</param>
		Public Function Expend(ByVal values() As Double, ByVal baseYear As Short) As Double()
			Return Expend(values, baseYear, 0, False)
		End Function

		''' <summary>Expends the specified <paramref name="values">values</paramref>, eventually inflating the values,
		''' over the profile of this appropriation according to specified relative values.</summary>
		''' <param name="values">Array of values to expend; values map to <paramref name="baseYear">baseYear</paramref>.</param>
		''' <param name="baseYear">Year of the specified <paramref name="values">values</paramref>.</param>
		''' <param name="firstYear">Starting year in which the specified <paramref name="values">values</paramref> correspond.</param>
		''' <param name="inflate">Set to <c>true</c> to inflate values, using the specified relative values as constant-year values,
		''' to determined compound (current-year) values before expending.
		''' Set to <c>false</c> to keep the values as current-year values, using the
		''' specified relative values as current-year values (default).</param>
		Public Function Expend(ByVal values() As Double, ByVal baseYear As Short, ByVal firstYear As Short, ByVal inflate As Boolean) As Double() Implements IAppropriation.Expend

			Dim newValues() As Double = New Double() {}
			' The cache is expanded over every year read below. Without inflation, base year 2020
			' with 3 values covers 2020 to 2022. With inflation and first year 2022, it covers
			' 2020 to 2024. CShort throws OverflowException if the last year passes
			' Short.MaxValue.
			If Not inflate Then mRateCache.Expand(baseYear, CShort(baseYear + values.Length - 1)) _
			Else mRateCache.Expand(System.Math.Min(baseYear, firstYear), CShort(System.Math.Max(baseYear, firstYear + values.Length - 1)))

			For n As Integer = 0 To values.Length - 1
				' Get relative value.
				Dim value As Double = values(n)

				' Expend value.
				If Not Double.IsNaN(value) AndAlso value <> 0 Then
					Dim factors() As Double
					If Not inflate Then
						' Without inflation every value uses the outlay factors of baseYear,
						' whatever its index n.
						factors = mRateCache.GetOutlayFactors(baseYear)
					Else
						' With inflation, value n is spent from year firstYear + n, and that
						' year's outlay factors are turned into expenditure rates relative to
						' baseYear.
						Dim year As Short = CShort(firstYear + n)
						factors = mRateCache.CalculateExpenditureRates(baseYear, year, mRateCache.GetOutlayFactors(year))
					End If
					newValues = WeldeMex.Aceit.Util.Math.Sum(n, newValues, WeldeMex.Aceit.Util.Math.Multiply(factors, values(n)))
				End If
			Next

			Return newValues

		End Function


		' Public generic methods.

		Public Function GetOwner(Of T)() As T

			' Returns Nothing (or the default of T) when there is no owner collection or its owner
			' is not a T.
			If Not mCollection Is Nothing Then
				Dim owner As Object = mCollection.Owner
				If TypeOf owner Is T Then Return DirectCast(owner, T)
			End If

		End Function


		' Private methods.

		Private Function IsValidFactor(ByVal factor As Double) As Boolean
			' Zero and positive infinity both pass, so Inflate tests for zero separately.
			If Not Double.IsNaN(factor) _
			AndAlso factor >= 0 _
			Then Return True
		End Function


		Public Overrides Sub BeginUpdate() Implements IAppropriation.BeginUpdate
			MyBase.BeginUpdate()
		End Sub

		Public Overrides Sub EndUpdate() Implements IAppropriation.EndUpdate

			' The pending flag is cleared before Reset so the reset runs only once.
			MyBase.EndUpdate()

			' Reset cache, if required.
			If mRequiresCacheReset Then mRequiresCacheReset = False : mRateCache.Reset()

		End Sub

		''' <summary>Sets the calculated values of <paramref name="appropriation">appropriation</paramref>
		''' with values from this appropriation.</summary>
		Public Sub Copy(ByVal appropriation As Appropriation)
			' This copies from the argument into this instance; Nothing leaves it unchanged.
			If Not appropriation Is Nothing Then
				' The argument's source is loaded before its XML is read.
				appropriation.LoadSource(False, True)
				Me.SetXml(appropriation.GetXml)
				' SetXml suspends tracking, so the copy is flagged modified explicitly.
				mForceModified = True
			End If
		End Sub


		' Clonable methods.

		''' <summary>Creates new instance of this class as a copy of itself, not containing an owner collection.</summary>
		Public Overrides Function Clone() As InflationData
			' The clone has no owner collection and is marked modified by Copy.
			Return New Appropriation(Nothing, Me)
		End Function


		' Protected overriden methods.

		Protected Overrides Sub OnModified(ByVal sender As Object, ByVal e As ModifiedEventArgs)

			' Clean up cache.
			Dim clearCache As Boolean
			' Once a reset is pending there is nothing more to decide until EndUpdate.
			If Not mRequiresCacheReset Then
				If e.CallingMethod Is Nothing Then
					clearCache = True
				ElseIf sender Is Me AndAlso Me.HasMethodName(e.CallingMethod, "AnnualEscalation", "BaseYear", "CompositeRatesMethod") Then
					clearCache = True
				End If
			End If
			' Inside BeginUpdate/EndUpdate the reset is deferred to EndUpdate, so many changes
			' cost one reset.
			If clearCache AndAlso Not MyBase.IsUpdating Then
				mRateCache.Reset()
			ElseIf clearCache Then
				mRequiresCacheReset = True
			End If

			' Allow base method to notify parent (owner) and fire event.
			MyBase.OnModified(sender, e)

		End Sub

		Protected Overrides Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
			' Loading always goes deep, whatever the caller asks for.
			Return MyBase.OnLoadingSource(reloading, True)
		End Function

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				mCollection = Nothing
				mInflationRates.Dispose()
				mOutlayRates.Dispose()
				mRateCache.Reset()
			End If
			MyBase.Dispose(disposing)
		End Sub


		' Private methods.

		Private Function GetAttributes() As AttributesCollection

			Dim attributes As New AttributesCollection

			attributes.Set("code", mCode, False, Integer.MinValue, Integer.MaxValue)
			attributes.Set("term", mTerm)
			attributes.Set("name", mName)
			attributes.Set("agency", mAgency, True)
			attributes.Set("base-year", mBaseYear, False, Short.MinValue, Short.MaxValue)
			attributes.Set("currency", mCurrency, True)
			attributes.Set("phase", mPhase, True)
			attributes.Set("calculate-compound-rates", mCalculateCompoundRates, True)
			' DirectRates is not written; SetAttributes reads a missing value back as DirectRates,
			' so the round trip is preserved.
			If mCompositeRatesMethod <> CompositeRateMethodEnum.DirectRates Then
				attributes.Set("composite-rates-method", DirectCast(mCompositeRatesMethod, System.Enum), True)
			End If
			' is-fiscal and start-month are written only for fiscal appropriations, with
			' start-month kept to the range 1 to 12.
			If mIsFiscal Then
				attributes.Set("is-fiscal", mIsFiscal, True)
				attributes.Set("start-month", mStartMonth, False, 1S, 12S)
			End If
			attributes.Set("revision", mRevision, True)
			attributes.Set("source-code", mSourceCode, True)
			attributes.Set("source-desc", mSourceDescription, True)
			attributes.Set("annual-escalation", mAnnualEscalation, True)

			Return attributes

		End Function

		Private Sub SetAttributes(ByVal attributes As AttributesCollection)
			mCode = attributes("code", 0, Integer.MinValue, Integer.MaxValue)
			mTerm = attributes("term")
			mName = attributes("name")
			mAgency = attributes("agency")
			mBaseYear = attributes("base-year", 0S, Short.MinValue, Short.MaxValue)
			mCurrency = attributes("currency")
			mPhase = attributes("phase")
			mCalculateCompoundRates = CType(attributes("calculate-compound-rates", TriState.Default, False), TriState)
			mCompositeRatesMethod = CType(attributes("composite-rates-method", CompositeRateMethodEnum.DirectRates, True), CompositeRateMethodEnum)
			mRevision = attributes("revision", Date.MinValue)
			mSourceCode = attributes("source-code")
			mSourceDescription = attributes("source-desc")
			mIsFiscal = attributes("is-fiscal", False)
			' start-month is read only when is-fiscal is set (default 1). Otherwise it keeps the
			' zero left by Clear.
			If mIsFiscal Then
				mStartMonth = attributes("start-month", 1S, 1S, 12S)
			End If
			' A missing value reads back as NaN, the same as an unset rate.
			mAnnualEscalation = attributes("annual-escalation", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
		End Sub

		Private Sub Clear()
			' Assigning Nothing to a value-type field sets it to zero or False.
			mCode = Nothing
			mTerm = Nothing
			mName = Nothing
			mAgency = Nothing
			mBaseYear = Nothing
			mCurrency = Nothing
			mPhase = Nothing
			mCompositeRatesMethod = CompositeRateMethodEnum.DirectRates
			mRevision = Date.MinValue
			mSourceCode = Nothing
			mSourceDescription = Nothing
			mIsFiscal = Nothing
			mStartMonth = Nothing
			mAnnualEscalation = Double.NaN
			mInflationRates.Clear()
			mOutlayRates.Clear()
		End Sub

		Private Function HasMethodName(ByVal method As MethodBase, ByVal ParamArray names() As String) As Boolean
			' Property setters arrive as set_<Name>; the four-character prefix is stripped before
			' matching names, without regard to case.
			If method.Name.StartsWith("set_") Then
				Dim value As String = method.Name.Substring(4)
				If Strings.FindCaseInsensitive(names, value) >= 0 Then Return True
			ElseIf Strings.FindCaseInsensitive(names, method.Name) >= 0 Then
				Return True
			End If
		End Function


	End Class

End Namespace
