' Stores one pair of discount rates, nominal and real, for a given year count, and discounts
' future values with them. Every write, whether through Years or the Rate indexer, goes through
' the PropertiesTracker, and IsModified reads its state. The AttributesCollection constructor and
' GetAttributes use the same three keys, so an object can be saved and rebuilt. The shared
' functions do the arithmetic, and the instance GetPresentValue feeds them the rate picked by
' type.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Xml

Namespace Inflation

    <Guid("E235875D-2FF1-4E65-838A-EC52B7592FAB")> _
    <ComVisible(True)> _
    Public Class DiscountRates
        Inherits ModifiedObjectBase
        Implements IDiscountRates

#Region " Static member declarations "

        ''' <summary>
        ''' Discounts over years minus an offset set by the method: 0 for EndOfYear, 0.5 for
        ''' MiddleOfYear, 1 for BeginningOfYear. Example: rate 0.05, future value 100, 2 years,
        ''' MiddleOfYear gives 100 / 1.05^1.5, about 92.94. A NaN rate gives NaN. Any other method
        ''' throws ArgumentException.
        ''' </summary>
        Public Shared Function GetPresentValue(ByVal method As DiscountMethodEnum, ByVal discountRate As Double, ByVal futureValue As Double, ByVal years As Integer) As Double
            Dim periods As Double
            If method = DiscountMethodEnum.EndOfYear Then
                periods = 0
            ElseIf method = DiscountMethodEnum.MiddleOfYear Then
                periods = 0.5
            ElseIf method = DiscountMethodEnum.BeginningOfYear Then
                periods = 1
            Else
                Throw New ArgumentException("Invalid discount method")
            End If
            Return futureValue * (1 / ((1 + discountRate) ^ (years - periods)))
        End Function

        ''' <summary>
        ''' Straight-line interpolation of the chosen rate between two rows by their year counts.
        ''' Example: low at 5 years with 0.04, high at 10 years with 0.06, years 7 gives (0.02 / 5)
        ''' * 2 + 0.04 = 0.048. Years outside the two rows extrapolate along the same line. Two rows
        ''' with equal Years give a zero divisor in Double arithmetic, so the result is infinite or
        ''' NaN rather than an exception.
        ''' </summary>
        Public Shared Function GetInterpolatedRate(ByVal low As DiscountRates, ByVal high As DiscountRates, ByVal years As Short, ByVal type As DiscountRateEnum) As Double
            Return ((high.Rate(type) - low.Rate(type)) / (high.Years - low.Years)) * (years - low.Years) + low.Rate(type)
        End Function

#End Region

#Region " Constructors "

        Public Sub New(ByVal years As Short)
            mYears = years
        End Sub

        ''' <summary>
        ''' Reads the keys GetAttributes writes; a missing years gives 0 and a missing rate gives
        ''' NaN. Fields are set directly, not through the tracked setters.
        ''' </summary>
        Public Sub New(ByVal attributes As AttributesCollection)
            mYears = attributes("years", CShort(0), Short.MinValue, Short.MaxValue)
            mNominal = attributes("nominal", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
            mReal = attributes("real", Double.NaN, Double.NegativeInfinity, Double.PositiveInfinity)
        End Sub

#End Region

#Region " Fields "

        Private mPropertiesTracker As New PropertiesTracker(Me, AddressOf OnModified)
        Private mYears As Short
        ''' <summary>
        ''' NaN marks a rate that has not been set; GetPresentValue then returns NaN.
        ''' </summary>
        Private mNominal As Double = Double.NaN
        Private mReal As Double = Double.NaN

#End Region

#Region " Properties "

        Public Property Years() As Short Implements IDiscountRates.Years
            Get
                Return mYears
            End Get
            Set(ByVal value As Short)
                mPropertiesTracker.SetValue(mYears, value)
            End Set
        End Property

        ''' <summary>
        ''' Default property, so Me(type) reads it. Only Nominal and Real are accepted, and both get
        ''' and set route through the private tracked properties.
        ''' </summary>
        Default Public Property Rate(ByVal type As DiscountRateEnum) As Double Implements IDiscountRates.Rate
            Get
                If type = DiscountRateEnum.Nominal Then
                    Return Me.Nominal
                ElseIf type = DiscountRateEnum.Real Then
                    Return Me.Real
                Else
                    Throw New ArgumentException("Invalid rate type")
                End If
            End Get
            Set(ByVal value As Double)
                If type = DiscountRateEnum.Nominal Then
                    Me.Nominal = value
                ElseIf type = DiscountRateEnum.Real Then
                    Me.Real = value
                Else
                    Throw New ArgumentException("Invalid rate type")
                End If
            End Set
        End Property

#End Region

#Region " Non-Public Properties "

        Protected Overrides ReadOnly Property PropertiesTracker() As PropertiesTracker
            Get
                Return mPropertiesTracker
            End Get
        End Property

        Private Property Nominal() As Double
            Get
                Return mNominal
            End Get
            Set(ByVal value As Double)
                mPropertiesTracker.SetValue(mNominal, value)
            End Set
        End Property

        Private Property Real() As Double
            Get
                Return mReal
            End Get
            Set(ByVal value As Double)
                mPropertiesTracker.SetValue(mReal, value)
            End Set
        End Property

#End Region

#Region " Methods "

#Region " Methods : Public "

        Public Overrides ReadOnly Property IsModified() As Boolean Implements IDiscountRates.IsModified
            Get
                Return mPropertiesTracker.HasModifiedValues
            End Get
        End Property

#End Region

#End Region

#Region " Methods : Non-Public "

        ''' <summary>
        ''' Discounts with this object's rate of the given type; periods is passed on as the year
        ''' count. Example: nominal 0.10, EndOfYear, future value 121, 2 periods gives 121 / 1.21 =
        ''' 100.
        ''' </summary>
        Public Function GetPresentValue(ByVal method As DiscountMethodEnum, ByVal type As DiscountRateEnum, ByVal futureValue As Double, ByVal periods As Integer) As Double
            Return DiscountRates.GetPresentValue(method, Me(type), futureValue, periods)
        End Function

        Friend Function GetAttributes() As AttributesCollection
            Dim attributes As New AttributesCollection
            attributes.Set("years", mYears)
            attributes.Set("nominal", mNominal, True)
            attributes.Set("real", mReal, True)
            Return attributes
        End Function

#End Region

    End Class

End Namespace
