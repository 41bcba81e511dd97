Option Compare Text
Option Strict On
Option Explicit On

Namespace Inflation

    ' The constructors of DiscountSet and DiscountTable (DiscountSet.vb holds the rest of both).
    Partial Public Class DiscountSet

        Public Sub New()
            MyBase.New()
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
        End Sub

        ''' <summary>Makes a copy of discountSet that belongs to library.</summary>
        Public Sub New(ByVal discountSet As DiscountSet, ByVal library As Library)
            Me.New()
            Copy(discountSet)
            mLibrary = library
        End Sub

        ''' <summary>Opens the set stored in source, in library.</summary>
        Public Sub New(ByVal name As String, ByVal source As Workspace.SourceBase, ByVal library As Library)
            MyBase.New(name, source)
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
            mLibrary = library
            If library IsNot Nothing Then mIsSystem = library.IsSystem
        End Sub

    End Class

    Partial Public Class DiscountTable

        ''' <summary>Creates an empty table contained within collection.</summary>
        Public Sub New(ByVal collection As Util.Collections.GenericCollection(Of DiscountTable))
            MyBase.New(collection)
            mDiscountRates = New DiscountRatesCollection()
            mPropertiesTracker = New Util.Events.PropertiesTracker(Me, AddressOf OnModified)
            mAggregatesTracker = New Util.Events.AggregatesTracker(Me, AddressOf OnModified, mDiscountRates)
        End Sub

        ''' <summary>Creates a copy of discountTable contained within collection.</summary>
        Public Sub New(ByVal collection As Util.Collections.GenericCollection(Of DiscountTable), ByVal discountTable As DiscountTable)
            Me.New(collection)
            Copy(discountTable)
        End Sub

        ''' <summary>Creates the table xmlString holds, contained within collection.</summary>
        Public Sub New(ByVal collection As Util.Collections.GenericCollection(Of DiscountTable), ByVal xmlString As String)
            Me.New(collection)
            SetXml(xmlString)
        End Sub

    End Class

End Namespace
