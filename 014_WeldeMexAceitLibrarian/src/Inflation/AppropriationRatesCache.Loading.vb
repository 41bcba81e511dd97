Option Compare Text
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util

Namespace Inflation

  ' The loading half of the partial class AppropriationRatesCache: it reads the appropriation's
  ' stored rates and outlay profiles into the cache that AppropriationRatesCache.vb expands.
  Partial Public Class AppropriationRatesCache

    ''' <summary>
    ''' Reads the base year, the defined annual escalation, the stored inflation rates and the outlay
    ''' profiles, then fills the cache over the defined years (the stored years and the base year).
    ''' The compound rate of the base year is 1 unless the table stores one. Runs once until Reset.
    ''' </summary>
    Public Sub Initialize() Implements Inflation.IAppropriationRatesCache.Initialize

      If mIsInitialized OrElse mAppropriation Is Nothing Then Return
      mIsInitialized = True

      mBaseYear = mAppropriation.BaseYear
      mDefinedAnnualEscalation = mAppropriation.AnnualEscalation

      mInflationYearMap = New Hashtable
      For Each rates As InflationRates In mAppropriation.InflationRates
        mInflationYearMap(rates.Year) = rates
      Next

      ' Outlay profiles sorted by year; GetOutlayFactors searches the years as boxed Shorts.
      Dim outlays As New SortedList
      For Each outlay As OutlayRates In mAppropriation.OutlayRates
        Dim factors(outlay.Count - 1) As Double
        For i As Integer = 0 To outlay.Count - 1
          factors(i) = outlay.Value(i)
        Next
        outlays(outlay.Year) = factors
      Next
      mOutlayYearList = New ArrayList(outlays.Keys)
      mOutlayFactorsList = New ArrayList(outlays.Values)

      ' Without a base year the defined years stay 0.
      If mBaseYear = 0 Then Return

      Dim firstYear As Short = mBaseYear
      Dim lastYear As Short = mBaseYear
      For Each year As Short In mInflationYearMap.Keys
        firstYear = System.Math.Min(firstYear, year)
        lastYear = System.Math.Max(lastYear, year)
      Next
      mFirstDefinedYear = firstYear
      mLastDefinedYear = lastYear

      Me.ReallocateCache(firstYear, lastYear)

      For k As Integer = 0 To mAnnualRateCount - 1
        If Not Me.LoadStoredRates(CShort(firstYear + k)) Then mAnnualEscalationRates(k) = mDefinedAnnualEscalation
      Next

      ' Chain the compound rates out from the base year: compound(k) = escalation(k) x compound(k - 1).
      Dim baseIndex As Integer = mBaseYear - firstYear
      If Double.IsNaN(mAnnualCompoundRates(baseIndex)) Then mAnnualCompoundRates(baseIndex) = 1.0

      For k As Integer = baseIndex + 1 To mAnnualRateCount - 1
        If Double.IsNaN(mAnnualCompoundRates(k)) Then
          mAnnualCompoundRates(k) = mAnnualEscalationRates(k) * mAnnualCompoundRates(k - 1)
        ElseIf Double.IsNaN(mAnnualEscalationRates(k)) AndAlso mAnnualCompoundRates(k - 1) <> 0 Then
          mAnnualEscalationRates(k) = mAnnualCompoundRates(k) / mAnnualCompoundRates(k - 1)
        End If
      Next

      For k As Integer = baseIndex - 1 To 0 Step -1
        If Double.IsNaN(mAnnualCompoundRates(k)) AndAlso mAnnualEscalationRates(k + 1) <> 0 Then
          mAnnualCompoundRates(k) = mAnnualCompoundRates(k + 1) / mAnnualEscalationRates(k + 1)
        ElseIf Double.IsNaN(mAnnualEscalationRates(k + 1)) AndAlso mAnnualCompoundRates(k) <> 0 Then
          mAnnualEscalationRates(k + 1) = mAnnualCompoundRates(k + 1) / mAnnualCompoundRates(k)
        End If
      Next

      ' Composite rates: stored (DirectRates), weighted by the outlay profile, or the compound history.
      Dim method As CompositeRateMethodEnum = mAppropriation.CompositeRatesMethod
      For m As Integer = mAnnualRateCount - 1 To 0 Step -1
        Dim year As Short = CShort(firstYear + m)
        If Double.IsNaN(mAnnualCompositeRates(m)) Then
          If mOutlayYearList.Count > 0 AndAlso Me.IsOutlayMethod(method) Then
            mAnnualCompositeRates(m) = Me.CalculateCompositeRate(method, year)
          ElseIf method = CompositeRateMethodEnum.ComHist Then
            mAnnualCompositeRates(m) = mAnnualCompoundRates(m)
          End If
        End If
        If mLastCompositeYear < year AndAlso Not Double.IsNaN(mAnnualCompositeRates(m)) Then mLastCompositeYear = year
      Next

    End Sub

    ''' <summary>
    ''' Copies the rates the table stores for year into the cache, leaving unset rates alone.
    ''' Returns False when the table holds no rates for year.
    ''' </summary>
    Private Function LoadStoredRates(year As Short) As Boolean

      Dim rates As InflationRates = TryCast(mInflationYearMap(year), InflationRates)
      If rates Is Nothing Then Return False

      Dim index As Integer = year - mFirstAvailableYear
      If Not Double.IsNaN(rates.Escalation) Then mAnnualEscalationRates(index) = rates.Escalation
      If Not Double.IsNaN(rates.Compound) Then mAnnualCompoundRates(index) = rates.Compound
      If Not Double.IsNaN(rates.Composite) AndAlso mAppropriation.CompositeRatesMethod <> CompositeRateMethodEnum.None Then mAnnualCompositeRates(index) = rates.Composite
      Return True

    End Function

    ''' <summary>The compound (base-year dollar) index of year, expanding the cache to it if needed.</summary>
    Public Function CompoundRate(year As Short) As Double
      If year < mFirstAvailableYear OrElse mLastAvailableYear < year Then Me.Expand(year, year)
      Return Me.AnnualCompoundRate(year)
    End Function

    ''' <summary>The composite (then-year dollar) index of year, expanding the cache to it if needed.</summary>
    Public Function CompositeRate(year As Short) As Double
      If year < mFirstAvailableYear OrElse mLastAvailableYear < year Then Me.Expand(year, year)
      Return Me.AnnualCompositeRate(year)
    End Function

  End Class

End Namespace
