' Panel list whose rows each wrap one item of type T in a TogglePanelListItem, with buttons from
' the factory given at construction. The selection queries walk the rows and return their items,
' either by selection and checked buttons or by requested button states. Items are mapped back to
' rows through IComparable for showing and hiding.
Namespace Forms

    Public Class TogglePanelList(Of T)

        Inherits PanelListBase

        ' Members
        Private mButtonFactory As TogglePanelButton.ButtonFactoryDelegate


        ' Constructors
        Public Sub New(buttonFactory As TogglePanelButton.ButtonFactoryDelegate)
            mButtonFactory = buttonFactory
        End Sub


        ' Properties
        Public ReadOnly Property SelectedItems As T()
            Get
                Dim result As New List(Of T)()

                For Each listItem In Array.GetArray(Of TogglePanelListItem(Of T))(Me.ListItems)
                    ' A row counts when it is selected, when it has no buttons at all, or when any
                    ' of its buttons is checked.
                    If listItem.Selected OrElse Not listItem.HasButtons Then
                        result.Add(listItem.Item)
                    Else
                        For Each button In listItem.Buttons
                            If button.Checked Then
                                result.Add(listItem.Item)
                                Exit For
                            End If
                        Next button
                    End If
                Next listItem

                Return result.ToArray()
            End Get
        End Property

        Public ReadOnly Property SelectedItems(ByVal buttonKey As String, ByVal buttonState As Boolean) As T()
            Get
                Return Me.SelectedItems(New KeyValuePair(Of String, Boolean)(buttonKey, buttonState))
            End Get
        End Property

        Public ReadOnly Property SelectedItems(ParamArray buttonStates As KeyValuePair(Of String, Boolean)()) As T()
            Get
                Dim result As New List(Of T)()

                For Each listItem In Array.GetArray(Of TogglePanelListItem(Of T))(Me.ListItems)
                    Dim include As Boolean = True

                    ' With no pairs, every row is returned. A row drops out only when a named
                    ' button exists on it with a different Checked state. So ("Edit", True) yields
                    ' rows whose Edit button is checked plus rows that have no Edit button; row
                    ' selection plays no part.
                    If buttonStates IsNot Nothing AndAlso buttonStates.Length > 0 Then
                        For Each buttonState In buttonStates
                            Dim button As TogglePanelButton = listItem(buttonState.Key)
                            If button IsNot Nothing AndAlso button.Checked <> buttonState.Value Then
                                include = False
                                Exit For
                            End If
                        Next buttonState
                    End If

                    If include Then result.Add(listItem.Item)
                Next listItem

                Return result.ToArray()
            End Get
        End Property

        Public ReadOnly Property Panel(item As T) As TogglePanelListItem(Of T)
            Get
                For Each candidate In Me.Panels
                    ' Items not implementing IComparable never match, so Panel returns Nothing for
                    ' them; otherwise the first row comparing equal wins.
                    If TypeOf item Is IComparable AndAlso DirectCast(item, IComparable).CompareTo(candidate.Item) = 0 Then Return candidate
                Next candidate

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Panels As TogglePanelListItem(Of T)()
            Get
                Return Array.GetArray(Of TogglePanelListItem(Of T))(Me.Controls)
            End Get
        End Property


        ' Methods
        Public Overloads Function Add(item As T) As TogglePanelListItem(Of T)
            Dim listItem As New TogglePanelListItem(Of T)(Me, item, mButtonFactory)
            MyBase.Add(listItem)
            Return listItem
        End Function

        Public Overloads Sub AddRange(items As T())
            Dim listItems As New List(Of TogglePanelListItem(Of T))

            For Each item In items
                listItems.Add(New TogglePanelListItem(Of T)(Me, item, mButtonFactory))
            Next item

            ' All rows are built first and handed to the base in one call.
            MyBase.AddRange(listItems.ToArray())
        End Sub

        Public Overloads Sub Hide(item As T)
            Me.Hide(item, False)
        End Sub

        Public Overloads Sub Hide(item As T, immediate As Boolean)
            ' An item with no matching row passes Nothing to the base.
            MyBase.Hide(Me.Panel(item), immediate)
        End Sub

        Public Overloads Sub Show(item As T)
            Me.Show(item, False)
        End Sub

        Public Overloads Sub Show(item As T, immediate As Boolean)
            MyBase.Show(Me.Panel(item), immediate)
        End Sub


    End Class

End Namespace
