Option Compare Text

Imports Util = WeldeMex.Aceit.Util

Namespace Inflation

    ' The Initialize half of the partial class InflationSet (InflationSet.vb).
    Partial Public MustInherit Class InflationSet

        ''' <summary>
        ''' Creates the item collection of the derived set (GetItemCollection) and tracks its edits.
        ''' </summary>
        Private Sub Initialize()
            mItems = GetItemCollection()
            mAggregatesTracker = New Util.Events.AggregatesTracker(Me, AddressOf OnModified, mItems)
        End Sub

    End Class

End Namespace
