Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Broadcasting
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Filtering
Imports Xunit

Public Class CollectionsAndFilteringTests

    <Fact>
    Public Sub NameValueCollectionParsesTypedValuesAndClampsThem()
        Dim values As New NameValueCollection("rate = 1.5; years=10; check=True; name=a=b", "="c, ";"c)
        Assert.Equal(1.5, values("rate", 0.0))
        Assert.Equal(8, values("years", 0, 1, 8))
        Assert.True(values("check", False))
        Assert.Equal("a=b", values("name", ""))
        Assert.Equal(42, values("missing", 42))
        values.Set("years", 3)
        values.Set("name", "", True)
        Assert.Equal(3, values("years", 0))
        Assert.Equal("a=b", values("name", ""))
    End Sub

    <Fact>
    Public Sub AssociativeStackKeepsValuesWithTheTopItem()
        Dim stack As New AssociativeStack()
        stack.Push("group", 2)
        stack.Push("child", New Object() {5, 6})
        Assert.Equal(5, stack.Value)
        Assert.Equal(6, stack.Value(1))
        stack.Pop()
        Assert.Equal(2, stack.Value)
    End Sub

    Private Class LengthFilter : Inherits NumericFilterNode : Implements IItemValueProvider
        Public Sub New(ByVal number As Integer, ByVal relationship As NumericRelationshipEnum)
            MyBase.New(number, relationship)
        End Sub
        Public Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
            Return CStr(item).Length
        End Function
    End Class

    Private Class NameFilter : Inherits TextFilterNode : Implements IItemValueProvider
        Public Sub New(ByVal text As String, ByVal relationship As TextualRelationshipEnum, ByVal invert As Boolean)
            MyBase.New(text, relationship, True, invert)
        End Sub
        Public Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
            Return item
        End Function
    End Class

    <Fact>
    Public Sub LogicNodeCombinesTextAndNumericFilters()
        Dim items() As String = {"Airframe", "Avionics", "Air vehicle", "Training"}
        Dim both As New LogicFilterNode(LogicOperationsEnum.And)
        both.Nodes.Add(New NameFilter("AIR", TextualRelationshipEnum.StartsWith, False))
        both.Nodes.Add(New LengthFilter(8, NumericRelationshipEnum.GreaterThan))
        Assert.Equal({"Air vehicle"}, both.Filter(items).Cast(Of String)())

        Dim either As New LogicFilterNode(LogicOperationsEnum.Or)
        either.Nodes.Add(New NameFilter("ion", TextualRelationshipEnum.Contains, False))
        either.Nodes.Add(New NameFilter("ing", TextualRelationshipEnum.EndsWith, True))
        Assert.Equal({"Airframe", "Avionics", "Air vehicle"}, either.Filter(items).Cast(Of String)())
        Assert.Equal(4, New LogicFilterNode().Filter(items).Count)
    End Sub

    Private Class Broadcaster : Inherits BroadcasterBase
        Public Sub Listen(ByVal listener As IBroadcastListener)
            AddListener(listener)
        End Sub
        Public Sub Forget(ByVal listener As IBroadcastListener)
            RemoveListener(listener)
        End Sub
        Public Function Send(ByVal text As String) As Boolean
            Return BeginBroadcast(Me, New MessageBroadcastArgs(text))
        End Function
    End Class

    Private Class Listener : Implements IBroadcastListener
        Public ReadOnly Received As New Threading.ManualResetEvent(False)
        Public Message As String
        Public Sub OnBroadcastReceived(ByVal sender As Object, ByVal e As BroadcastArgs) Implements IBroadcastListener.OnBroadcastReceived
            Message = CType(e, MessageBroadcastArgs).Message
            Received.Set()
        End Sub
    End Class

    <Fact>
    Public Sub BroadcastReachesListenersUntilTheyAreRemoved()
        Dim source As New Broadcaster()
        Dim listener As New Listener()
        Assert.False(source.Send("nobody"))
        source.Listen(listener)
        Assert.Throws(Of ArgumentException)(Sub() source.Listen(listener))
        Assert.True(source.Send("saved"))
        Assert.True(listener.Received.WaitOne(5000))
        Assert.Equal("saved", listener.Message)
        source.Forget(listener)
        Assert.False(source.Send("again"))
    End Sub

    <Fact>
    Public Sub SortedCollectionReportsOnlyTheItemsItAddsAndMoves()
        Dim names As New GenericCollection(Of String)("b", "a")
        names.Sort()
        Dim added As Integer = 0
        AddHandler names.Added, Sub(sender, e) added += 1
        Assert.True(names.Add("a") < 0)
        Assert.Equal(0, added)
        names.Move(names.Count, "a")
        names.Move(0, "missing")
        Assert.Equal({"a", "b"}, names.ToArray())
        names.Move(1, "a")
        Assert.Equal({"b", "a"}, names.ToArray())
    End Sub

    <Fact>
    Public Sub ParametersSplitAConditionalFunctionWithAComparison()
        Dim parameters As New ParametersCollection("IF(a=b,1,2)")
        Assert.False(parameters.HasFunctionAssignment)
        Assert.Equal("IF(", parameters.FunctionName)
        Assert.Equal({"a=b", "1", "2"}, parameters.ToArray())
    End Sub

    Private Class ValueFilter : Inherits NumericFilterNode : Implements IItemValueProvider
        Public Sub New(ByVal number As Object)
            MyBase.New(number, NumericRelationshipEnum.EqualTo)
        End Sub
        Public Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
            Return item
        End Function
    End Class

    <Fact>
    Public Sub NumericNodeTakesEnumNumbersAndFailsMissingValues()
        Dim items() As Object = {LogicOperationsEnum.And, Nothing, LogicOperationsEnum.Or}
        Assert.Equal(Of Object)(LogicOperationsEnum.Or, Assert.Single(New ValueFilter(LogicOperationsEnum.Or).Filter(items)))
    End Sub

End Class
