Option Compare Text
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Util

Namespace Inflation

  <System.Runtime.InteropServices.Guid("6E23FA36-4FDD-4C53-82BF-81CF69408748")>
  <System.Runtime.InteropServices.ComVisible(True)>
  Partial Public Class AppropriationRatesCache
    Implements IAppropriationRatesCache, IDisposable

#Region "Data Members"

    Private mAppropriation As Appropriation

    Private mIsInitialized As Boolean
    Private mInflationYearMap As Hashtable
    Private mOutlayYearList As ArrayList
    Private mOutlayFactorsList As ArrayList

    Private mBaseYear As Short
    Private mFirstDefinedYear As Short
    Private mLastDefinedYear As Short
    Private mFirstAvailableYear As Short
    Private mLastAvailableYear As Short
    Private mLastCompositeYear As Short

    Private mAnnualEscalationRates As Double()
    Private mAnnualCompoundRates As Double()
    Private mAnnualCompositeRates As Double()
    Private mAnnualRateCount As Short

    ''' <summary>
    ''' NaN means no user-defined escalation. Expand tests it to choose between the defined rate and
    ''' stored or carried-forward rates.
    ''' </summary>
    Private mDefinedAnnualEscalation As Double = Double.NaN
    Private mFutureAnnualEscalation As Double = Double.NaN

#End Region

#Region "Constructors"

    Public Sub New(appropriation As Appropriation)
      Me.New(appropriation, False)

    End Sub
    Public Sub New(appropriation As Appropriation, deferInitialize As Boolean)
      MyBase.New()
      mAppropriation = appropriation

      If (Not deferInitialize) Then Me.Initialize()

    End Sub

#End Region

#Region "Properties: Public"

    Private ReadOnly Property AnnualEscalationRate(year As Short) As Double Implements Inflation.IAppropriationRatesCache.AnnualEscalationRate

      Get
        If (mFirstAvailableYear <= year AndAlso year <= mLastAvailableYear) Then
          ' Arrays are zero-based from mFirstAvailableYear, so the index is year − first.
          Return mAnnualEscalationRates(CInt(year - mFirstAvailableYear))
        Else
          ' Unlike the compound and composite properties, this interface indexer throws outside
          ' the range instead of returning NoValue.
          Throw New InvalidOperationException(String.Format("There are no rates for {0}", year))
        End If
      End Get
    End Property

    Public ReadOnly Property AnnualCompoundRate(year As Short) As Double

      Get
        Return If(mFirstAvailableYear <= year AndAlso year <= mLastAvailableYear,
          mAnnualCompoundRates(CInt(year - mFirstAvailableYear)),
          Math.NoValue.Number)
      End Get
    End Property

    Public ReadOnly Property AnnualCompositeRate(year As Short) As Double

      Get
        Return If(mFirstAvailableYear <= year AndAlso year <= mLastAvailableYear,
          mAnnualCompositeRates(CInt(year - mFirstAvailableYear)),
          Math.NoValue.Number)
      End Get
    End Property

    ''' <summary>
    ''' Retrieves the first year of defined inflation rates
    ''' </summary>
    ''' <returns>0 if a base year has not been set</returns>
    Public ReadOnly Property FirstDefinedYear As Short Implements Inflation.IAppropriationRatesCache.FirstDefinedYear

      Get
        Return mFirstDefinedYear

      End Get
    End Property

    ''' <summary>
    ''' Retrieves the last year of defined inflation rates
    ''' </summary>
    ''' <returns>0 if a base year has not been set</returns>
    Public ReadOnly Property LastDefinedYear As Short Implements Inflation.IAppropriationRatesCache.LastDefinedYear

      Get
        Return mLastDefinedYear

      End Get
    End Property

    ''' <summary>
    ''' Retrieves the first year of inflation rates that are available either 
    ''' because they are defined or because they have been calculated through 
    ''' parent or composite roll_up escalation
    ''' </summary>
    ''' <returns>0 if a base year has not been set</returns>
    Public ReadOnly Property FirstAvailableYear As Short Implements Inflation.IAppropriationRatesCache.FirstAvailableYear

      Get
        Return mFirstAvailableYear

      End Get
    End Property

    ''' <summary>
    ''' Retrieves the last year of inflation rates that are available either 
    ''' because they are defined or because they have been calculated through 
    ''' parent or composite roll_up escalation
    ''' </summary>
    ''' <returns>0 if a base year has not been set</returns>
    Public ReadOnly Property LastAvailableYear As Short Implements Inflation.IAppropriationRatesCache.LastAvailableYear

      Get
        Return mLastAvailableYear

      End Get
    End Property

    Public ReadOnly Property IsInitialized As Boolean Implements Inflation.IAppropriationRatesCache.IsInitialized

      Get
        Return mIsInitialized

      End Get
    End Property

#End Region

#Region "Methods: Public"

    ''' <summary>
    ''' Expands the inflation rate cache, if necessary, to include the
    ''' inflation rates for one or more relative years.  This method should 
    ''' be called whenever the Active Set changes and when inflation rates
    ''' are going to be requested for the first time using year(s) outside
    ''' the currently avaiable range.
    ''' </summary>
    ''' <param name="firstRequestedYear">The absolute value of the earliest possible inflation rate relative year</param>
    ''' <param name="secondRequestedYear">The absolute value of the latest possible inflation rate relative year</param>
    Sub Expand(firstRequestedYear As Short, secondRequestedYear As Short) Implements Inflation.IAppropriationRatesCache.Expand

      Me.Expand(New Short() {firstRequestedYear, secondRequestedYear})

    End Sub
    ''' <summary>
    ''' With no years or an empty array, the cache expands to the defined year range.
    ''' </summary>
    Sub Expand(ParamArray years As Short())

      'How to expand the cache and minimize recalculations of composite
      'escalation factors(because inflation methods such as November Outlay
      'need them)
      '
      '1. Determine the new first and last available years from the specified years array
      '   Only expand defined years to full defined year range when the user has
      '   not defined any escalations
      '2. Determine the number of years to add before the current first available year
      '3. Determine the last year that outlays can occur based on outlay factor weights history
      '   from last composite year, last available year, last defined year, ans specified years
      '4. Determine the number of years to add after the current last available year
      '5. Reallocate escalation arrays using new array bounds
      '6. Backfill the space added before the current first available year
      '7. Recalculate compound all rates after the last defined year
      '   This becomes necessary when the limits of the defined year range have been
      '   moved or the number of available years after the last defined year has been
      '   expanded through the addition of space at the end
      '7.1 Load any defined rates stored in the database
      '7.2 Recalculate each rate as the previous composite rate multiplied by the previous defined rate
      '   The first rate after the last defined year is the last defined rate
      '8. Calculate composite rates as the prevailing rate for each year starting with the current last composite year
      '9. For any spaces added before the firist available year, set composite to compound

      Me.Initialize()

      Dim firstNewAvailableYear As Short
      Dim lastNewAvailableYear As Short
      Dim yearsBefore As Short
      Dim lastOutlayYear As Short
      Dim yearsAfter As Short

      'Determine new available year range from requested years
      If (years IsNot Nothing AndAlso years.Length <> 0) Then
        For Each year As Short In years
          ' AndAlso binds tighter than OrElse, so a zero year is taken only while nothing is
          ' stored yet. The first nonzero year then replaces it, and later zeros never narrow the
          ' range.
          If (firstNewAvailableYear = 0 OrElse firstNewAvailableYear > year AndAlso year <> 0) Then firstNewAvailableYear = year
          If (lastNewAvailableYear = 0 OrElse lastNewAvailableYear < year AndAlso year <> 0) Then lastNewAvailableYear = year
        Next

        'Only expand defined years to full defined year range when the user has
        'not defined any escalations because the ynRollUp setting when false limits
        'the lower bound of inflation rates to that of the first defined year
        If Double.IsNaN(mDefinedAnnualEscalation) Then
          firstNewAvailableYear = System.Math.Max(mFirstDefinedYear, firstNewAvailableYear)
        End If

      Else
        'No specific to be expanded to
        firstNewAvailableYear = mFirstDefinedYear
        lastNewAvailableYear = mLastDefinedYear

      End If

      'Determine the number of years to add before the current first available year
      yearsBefore = System.Math.Max(CShort(mFirstAvailableYear - firstNewAvailableYear), CShort(0))

      'Determine the last year that outlays can occur based on outlay factor weights history
      'from last composite year, last available year, last defined year, ans specified years
      lastOutlayYear = Me.GetLastOutlayYear(System.Math.Max(mLastCompositeYear, firstNewAvailableYear), System.Math.Max(lastNewAvailableYear, mLastCompositeYear))

      'Determine number of years to add after the current last available year
      yearsAfter = Math.IIf(lastNewAvailableYear > mLastCompositeYear AndAlso lastOutlayYear > mLastAvailableYear,
        CShort(lastOutlayYear - mLastAvailableYear), CShort(0))

      'Reallocate escalation arrays using a new last available year
      If (yearsBefore + yearsAfter > 0) Then
        ' Captured before ReallocateCache changes mAnnualRateCount. It is the number of old rates,
        ' which still sit from index 0 after ReDim Preserve.
        Dim fromIndex As Integer = mAnnualRateCount

        ' This moves mFirstAvailableYear to the new first year. Every index below is relative to
        ' the new start, so the old rates must be shifted right next.
        Me.ReallocateCache(CShort(mFirstAvailableYear - yearsBefore), CShort(mLastAvailableYear + yearsAfter))

        'Shift cach content to the cache index of the first requested year
        Me.ShiftCachedRates(yearsBefore, fromIndex)

        'Backfill the years prior to the first available year
        For j As Integer = yearsBefore - 1 To 0 Step -1
          Dim year As Short = CShort(mFirstAvailableYear + j)

          If (Not Me.LoadStoredRates(year)) Then
            mAnnualEscalationRates(j) = mDefinedAnnualEscalation
          End If

          'Calculate compound rate
          If (j + 1 < mAnnualRateCount) Then
            Dim index As Integer = j + 1
            ' Backfilled years are filled from the year after them. A missing escalation is
            ' derived as the compound ratio; otherwise the compound rate is walked backwards.
            ' Example: compound 1.06 and escalation 1.03 at j+1 give 1.06 / 1.03 ≈ 1.0291 at j.
            ' The loop runs j downwards so year j+1 is done first.
            If (Double.IsNaN(mAnnualEscalationRates(index)) AndAlso mAnnualCompoundRates(j) <> 0) Then
              mAnnualEscalationRates(index) = mAnnualCompoundRates(index) / mAnnualCompoundRates(j)
            ElseIf (Double.IsNaN(mAnnualCompoundRates(j)) AndAlso mAnnualEscalationRates(index) <> 0) Then
              mAnnualCompoundRates(j) = mAnnualCompoundRates(index) / mAnnualEscalationRates(index)
            End If
          End If
        Next

        'Calculate rates starting with the year following the last defined year
        For k As Integer = mAnnualRateCount - yearsAfter To mAnnualRateCount - 1
          Dim year As Short = CShort(mFirstAvailableYear + k)

          ' Past the last defined year, a user-defined escalation wins. Without one, the previous
          ' year's rate is carried forward.
          If (year > mLastDefinedYear) Then
            If (Not Double.IsNaN(mDefinedAnnualEscalation)) Then
              mAnnualEscalationRates(k) = mDefinedAnnualEscalation
            Else
              'Calculate and store the future annual escalation rate
              If (Double.IsNaN(mFutureAnnualEscalation)) Then mFutureAnnualEscalation = mAnnualEscalationRates(k - 1)
              ' The first future escalation is kept in mFutureAnnualEscalation, so later
              ' expansions reuse the same rate until Reset clears it.
              mAnnualEscalationRates(k) = mFutureAnnualEscalation
            End If

          ElseIf (Not Me.LoadStoredRates(year)) AndAlso (Not Double.IsNaN(mDefinedAnnualEscalation)) Then
            ' Inside the defined range a stored rate wins. The defined escalation only fills years
            ' with no stored rate.
            mAnnualEscalationRates(k) = mDefinedAnnualEscalation
          End If

          ' The first slot has no previous year to chain from.
          If (k > 0) Then
            Dim previous As Integer = k - 1
            ' Forward chaining is compound(k) = escalation(k) × compound(k−1), e.g. 1.02 × 1.05 =
            ' 1.071. When only a compound rate exists, the escalation is recovered as the ratio
            ' instead.
            If (Double.IsNaN(mAnnualEscalationRates(k)) AndAlso mAnnualCompoundRates(previous) <> 0) Then
              mAnnualEscalationRates(k) = mAnnualCompoundRates(k) / mAnnualCompoundRates(previous)
            ElseIf (Double.IsNaN(mAnnualCompoundRates(k))) Then
              mAnnualCompoundRates(k) = mAnnualEscalationRates(k) * mAnnualCompoundRates(previous)
            End If
          End If
        Next

        'Calculate composite rates
        If (mOutlayYearList.Count > 0 AndAlso Me.IsOutlayMethod(mAppropriation.CompositeRatesMethod)) Then
          ' Covers the whole cache but computes only slots still NaN, so existing composites are
          ' kept. A composite reads compound rates of later years, so this must follow the
          ' compound passes.
          For m As Integer = mAnnualRateCount - 1 To 0 Step -1
            Dim year As Short = CShort(mFirstAvailableYear + m)

            If (Double.IsNaN(mAnnualCompositeRates(m))) Then
              mAnnualCompositeRates(m) = Me.CalculateCompositeRate(mAppropriation.CompositeRatesMethod, year)
            End If

            ' mLastCompositeYear only moves forward, and only for years whose composite could be
            ' computed. Later expansions use it for the outlay-year scan and the yearsAfter test.
            If (mLastCompositeYear < year AndAlso (Not Double.IsNaN(mAnnualCompositeRates(m)))) Then mLastCompositeYear = year
          Next
        ElseIf (mAppropriation.CompositeRatesMethod = CompositeRateMethodEnum.ComHist) Then
          ' ComHist copies compound into composite only for the slots just added at either end.
          For m As Integer = 0 To yearsBefore - 1
            mAnnualCompositeRates(m) = mAnnualCompoundRates(m)
          Next

          For m As Integer = mAnnualRateCount - yearsAfter To mAnnualRateCount - 1
            mAnnualCompositeRates(m) = mAnnualCompoundRates(m)
          Next
        End If
      End If

    End Sub

    Public Sub Reset()

      Me.Reset(False)

    End Sub
    Public Sub Reset(deferInitialize As Boolean) Implements Inflation.IAppropriationRatesCache.Reset

      'Set all data members to default values(Nothing, 0, ...)
      mIsInitialized = False
      mInflationYearMap = Nothing

      mOutlayYearList = Nothing
      mOutlayFactorsList = Nothing

      mBaseYear = 0
      mFirstDefinedYear = 0
      mLastDefinedYear = 0
      mFirstAvailableYear = 0
      mLastAvailableYear = 0
      mLastCompositeYear = 0

      mAnnualRateCount = 0
      mAnnualEscalationRates = Nothing
      mAnnualCompoundRates = Nothing
      mAnnualCompositeRates = Nothing

      mDefinedAnnualEscalation = Double.NaN
      mFutureAnnualEscalation = Double.NaN

      If (Not deferInitialize) Then Me.Initialize()

    End Sub
    Public Function GetOutlayFactors(year As Short) As Double()

      If (mOutlayYearList IsNot Nothing) Then
        ' BinarySearch needs mOutlayYearList sorted ascending and holding boxed Short years. The
        ' default comparer throws when an element's type differs from the Short being searched.
        Dim outlayIndex As Integer = mOutlayYearList.BinarySearch(CObj(year))

        ' A miss returns the complement of the insertion index, so one less selects the latest
        ' outlay year before the requested one. Example: list {2010, 2015} and year 2013 give -2;
        ' Not -2 = 1, minus 1 = 0, the 2010 factors. Years before the first entry yield Nothing.
        If (outlayIndex < 0) Then outlayIndex = (Not outlayIndex) - 1
        If (outlayIndex >= 0) Then Return DirectCast(mOutlayFactorsList.Item(outlayIndex), Double())
      End If

      Return Nothing
    End Function

    Public Function CalculateCompositeRate(method As CompositeRateMethodEnum, year As Short) As Double

      Return Me.CalculateCompositeRate(method, year, Me.GetOutlayFactors(year))

    End Function
    Public Function CalculateCompositeRate(method As CompositeRateMethodEnum, year As Short, outlayFactors As Double()) As Double

      Dim yearIndex As Integer = year - mFirstAvailableYear

      ' Every year from year to year + factors − 1 must lie in the cache. Otherwise, or for empty
      ' factors or a year before the first available, the result is NaN.
      If (outlayFactors IsNot Nothing AndAlso 0 < outlayFactors.Length AndAlso 0 <= yearIndex AndAlso yearIndex + outlayFactors.Length - 1 < mAnnualRateCount) Then
        Dim rate As Double = 0.0
        Dim recurringRate As Double

        'Sum outlay factors multiplied by compound year rates
        For i As Integer = outlayFactors.Length - 1 To 0 Step -1
          recurringRate = mAnnualCompoundRates(yearIndex + i)

          If (Not Double.IsNaN(recurringRate)) Then
            If (method = CompositeRateMethodEnum.StandardOutlay) Then
              ' StandardOutlay is a harmonic weighting, 1 / Σ(f / c); other methods use Σ(f × c).
              ' Example: factors {0.6, 0.4} and compounds {1.0, 1.1} give Army 0.6 + 0.44 = 1.04
              ' and Standard 1 / (0.6 + 0.3636) ≈ 1.0377.
              rate += outlayFactors(i) / recurringRate
            Else
              rate += outlayFactors(i) * recurringRate
            End If
          Else
            ' One missing compound rate in the window makes the whole composite NaN.
            Return Double.NaN
          End If
        Next

        ' A zero sum gives NaN rather than a division by zero.
        If (rate <> 0.0) Then
          If (method = CompositeRateMethodEnum.StandardOutlay) Then
            Return 1.0 / rate
          Else
            Return rate
          End If
        End If
      End If

      Return Double.NaN
    End Function
    Public Function CalculateExpenditureRates(baseYear As Short, spendYear As Short) As Double()

      Return Me.CalculateExpenditureRates(baseYear, spendYear, Me.GetOutlayFactors(baseYear))

    End Function
    Public Function CalculateExpenditureRates(baseYear As Short, spendYear As Short, outlayFactors As Double()) As Double()

      ' Without outlay factors the result is an empty array, not Nothing.
      If (outlayFactors Is Nothing OrElse outlayFactors.Length = 0) Then Return New Double() {}

      Dim fromYear As Short = System.Math.Min(spendYear, baseYear)
      Dim toYear As Short = CShort(System.Math.Max(spendYear, baseYear) + outlayFactors.Length - 1)
      Dim escalationRates As Double()
      Dim expenditureRates As Double()
      Dim outlayMethod As CompositeRateMethodEnum

      ' The range spans the base year and the whole spending window from spendYear, so every year
      ' the following steps use lies in the available range.
      If (fromYear < mFirstAvailableYear OrElse mLastAvailableYear < toYear) Then
        'Expand Cache
        Me.Expand(fromYear, toYear)
      End If

      'Step 1: Calculate spend year versus base year compound rate ratios
      ReDim escalationRates(outlayFactors.Length - 1)
      For spendIndex As Integer = outlayFactors.Length - 1 To 0 Step -1
        escalationRates(spendIndex) = Me.CompoundRate(CShort(spendYear + spendIndex))
      Next

      expenditureRates = Math.Divide(escalationRates, Me.CompoundRate(baseYear))

      'Step 2: Calculate base year recurring rate
      expenditureRates = Math.Multiply(New Double()() {outlayFactors, expenditureRates})

      'Step 3: Convert to base or new year dollars if necessary
      outlayMethod = Me.mAppropriation.CompositeRatesMethod

      If (Not Me.IsOutlayMethod(outlayMethod)) Then
        ' Option Compare Text makes these agency comparisons case-insensitive. Non-outlay methods
        ' fall back to ArmyOutlay for these two agencies and StandardOutlay for all others.
        If (Me.mAppropriation.Agency = "ARMY") Or (Me.mAppropriation.Agency = "USCG") Then
          outlayMethod = CompositeRateMethodEnum.ArmyOutlay
        Else
          outlayMethod = CompositeRateMethodEnum.StandardOutlay
        End If
      End If

      ' StandardOutlay results are rescaled by the standard composite over the Army composite for
      ' spendYear's window. A NaN composite carries into that factor.
      If (outlayMethod = CompositeRateMethodEnum.StandardOutlay) Then
        Dim baseYearExchangeRate As Double = Me.CalculateCompositeRate(CompositeRateMethodEnum.StandardOutlay, spendYear, outlayFactors)
        Dim newYearExchangeRate As Double = Me.CalculateCompositeRate(CompositeRateMethodEnum.ArmyOutlay, spendYear, outlayFactors)

        Return Math.Multiply(expenditureRates, baseYearExchangeRate / newYearExchangeRate)
      Else
        Return expenditureRates
      End If

    End Function

    Public Sub Dispose() Implements IDisposable.Dispose

      Me.Dispose(True)

    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)

      If (disposing) Then
        mAppropriation = Nothing

        ' deferInitialize True lets disposal clear the cache without loading it again.
        Me.Reset(True)
      End If

    End Sub

#End Region

#Region "Methods: Private"

    Private Sub ReallocateCache(firstYear As Short, lastYear As Short)

      ' Only slots from the old count up are new. Their NaN marks them as not loaded, which the
      ' IsNaN tests in Expand rely on.
      Dim oldRateCount As Short = mAnnualRateCount

      mFirstAvailableYear = firstYear
      mLastAvailableYear = lastYear
      ' Inclusive count, e.g. 2015 to 2030 gives 16 rates.
      mAnnualRateCount = CShort(mLastAvailableYear - mFirstAvailableYear + 1)

      ReDim Preserve mAnnualEscalationRates(mAnnualRateCount - 1)
      ReDim Preserve mAnnualCompoundRates(mAnnualRateCount - 1)
      ReDim Preserve mAnnualCompositeRates(mAnnualRateCount - 1)

      'Initialize the new rates added to Double.NaN
      'because calculating a compound rate only works
      'if the previous rate is not equal to zero
      For i As Integer = oldRateCount To mAnnualRateCount - 1

        mAnnualEscalationRates(i) = Double.NaN
        mAnnualCompoundRates(i) = Double.NaN
        mAnnualCompositeRates(i) = Double.NaN

      Next

    End Sub
    Private Sub ShiftCachedRates(distance As Short, count As Integer)

      If (distance > 0 AndAlso count > 0) Then

        'Shift the annual rates the specified Distance over
        Dim last As Integer = distance + count - 1

        ' Copies run from the highest index down because source and target overlap. An ascending
        ' copy would overwrite rates before they are moved.
        For f As Integer = last To distance Step -1

          Dim t As Integer = f - distance
          mAnnualEscalationRates(f) = mAnnualEscalationRates(t)
          mAnnualCompoundRates(f) = mAnnualCompoundRates(t)
          mAnnualCompositeRates(f) = mAnnualCompositeRates(t)

        Next f

        'Fill the left-over distance with Double.NaN
        For t As Integer = 0 To distance - 1
          ' Front slots become NaN so the backfill pass treats them as unloaded.
          mAnnualEscalationRates(t) = Double.NaN
          mAnnualCompoundRates(t) = Double.NaN
          mAnnualCompositeRates(t) = Double.NaN

        Next t
      End If

    End Sub
    Private Function GetLastOutlayYear(firstYear As Short, lastYear As Short) As Short

      Dim year As Short
      Dim outlayFactors As Double()

      ' Starts at lastYear and extends to the end of any outlay window that begins in range. For
      ' example, 4 factors for 2025 reach 2028.
      GetLastOutlayYear = lastYear

      For year = firstYear To lastYear
        outlayFactors = Me.GetOutlayFactors(year)

        If (outlayFactors IsNot Nothing) Then GetLastOutlayYear = System.Math.Max(GetLastOutlayYear, CShort(year + outlayFactors.Length - 1))
      Next year

    End Function
    Private Function IsOutlayMethod(method As CompositeRateMethodEnum) As Boolean

      Return method = CompositeRateMethodEnum.ArmyOutlay OrElse method = CompositeRateMethodEnum.StandardOutlay

    End Function

#End Region

  End Class

End Namespace
