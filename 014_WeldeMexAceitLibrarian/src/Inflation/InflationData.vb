' Abstract base for one inflation data item: a signed XML object that wraps a collection and can
' clone itself. Both constructors assign the collection through the overridable Collection
' property, so the derived setter runs before the derived constructor's own body.
Imports Aceit = WeldeMex.Aceit
Imports Collections = System.Collections
Imports Util = WeldeMex.Aceit.Util
Imports Workspace = WeldeMex.Aceit.Workspace


Namespace Inflation
    Public MustInherit Class InflationData
        Inherits Workspace.SignedXmlDataObjectBase


#Region "Public Properties"

        Public MustOverride Property Collection() As Collections.ICollection

#End Region


#Region "Public Methods"

        Public MustOverride Function Clone() As InflationData

#End Region


#Region "Construction"

        Public Sub New(ByVal collection As Collections.ICollection)

            MyBase.New()

            Me.Collection = collection

        End Sub


        Public Sub New(ByVal collection As Collections.ICollection, _
                       ByVal source As Workspace.SourceBase)

            MyBase.New(source)

            Me.Collection = collection

        End Sub

#End Region

    End Class
End Namespace
