' One row of a TogglePanelList: a left-aligned label with the item's text, and the factory's
' buttons stacked from the right edge leftwards. Clicking the row or its label flips Selected.
' Deselecting unchecks every button and may turn their Clicky off, and any button's CheckedChanged
' makes the other buttons rerun Update. Option Compare Text makes the caption lookup
' case-insensitive.
Option Compare Text

Imports System.Windows.Forms

Namespace Forms

    Public Class TogglePanelListItem(Of T)

        Inherits PanelListItemBase

        ' Members
        Private mItem As T
        Private mLabel As Label

        Private mClicky As TriState = TriState.Default
        Private mHasButtons As Boolean = False


        ' Constructors
        Public Sub New(panelList As TogglePanelList(Of T), item As T, buttonFactory As TogglePanelButton.ButtonFactoryDelegate)
            MyBase.New(panelList)

            mItem = item

            AddHandler Me.Click, AddressOf Me.OnItemClick

            'Add Panels
            Dim available = Me.ClientSize.Width - InnerPadding
            Dim side = Me.PanelHeight - InnerPadding

            If buttonFactory IsNot Nothing Then
                Dim created = buttonFactory()
                If created IsNot Nothing Then
                    For Each newButton In created
                        newButton.Size = New Size(side, side)
                        newButton.Location = New Point(available - side, (Me.ClientSize.Height - side) \ 2)
                        Me.Controls.Add(newButton)

                        ' Button clicks also reach OnItemClick, which ignores them, so pressing a
                        ' button does not toggle the row.
                        AddHandler newButton.Click, AddressOf Me.OnItemClick
                        AddHandler newButton.CheckedChanged, AddressOf Me.OnButtonChecked

                        available = newButton.Left - InnerPadding
                        mHasButtons = True
                    Next newButton
                End If
            End If

            mLabel = New Label()
            mLabel.Size = New Size(available - InnerPadding, side)
            mLabel.Location = New Point(InnerPadding, (Me.ClientSize.Height - side) \ 2)
            mLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            mLabel.TextAlign = ContentAlignment.MiddleLeft
            mLabel.AutoSize = False
            mLabel.AutoEllipsis = True
            ' The item must not be Nothing here, since its text is read directly.
            mLabel.Text = item.ToString
            Me.Controls.Add(mLabel)

            AddHandler mLabel.Click, AddressOf Me.OnItemClick

            'Unselected is default state
            Me.Selected = False
        End Sub


        ' Properties
        Public Property Clicky As TriState
            Get
                Return mClicky
            End Get
            Set(value As TriState)
                mClicky = value
            End Set
        End Property

        Public ReadOnly Property Item As T
            Get
                Return mItem
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                ' Before the label exists, the item's own text is used; with neither, Nothing is
                ' returned.
                If mLabel IsNot Nothing Then
                    Return mLabel.Text
                ElseIf mItem IsNot Nothing Then
                    Return mItem.ToString
                End If
            End Get
            Set(value As String)
                If mLabel IsNot Nothing Then
                    mLabel.Text = value
                Else
                    Throw New InvalidOperationException()
                End If
            End Set
        End Property

        Public Overrides Property Selected As Boolean
            Get
                Return MyBase.Selected
            End Get
            Set(value As Boolean)
                MyBase.Selected = value
                If mLabel IsNot Nothing Then
                    mLabel.ForeColor = Me.ForeColor
                End If

                ' Deselecting unchecks every button, raising CheckedChanged for each one that was
                ' checked. Selecting again does not restore Clicky; only Update recomputes it, and
                ' only for buttons with a shouldEnable delegate.
                For Each toggle In Me.Buttons
                    If Not value Then
                        toggle.Checked = False
                        If toggle.Behavior(TogglePanelButton.FlagsEnum.InactiveDisables) Then
                            toggle.Clicky = False
                        End If
                    End If
                Next toggle

                For Each toggle In Me.Buttons
                    toggle.Update()
                Next toggle
            End Set
        End Property


        Default Public ReadOnly Property Button(caption As String) As TogglePanelButton
            Get
                For Each toggle In Me.Buttons
                    ' Comparison is case-insensitive under Option Compare Text, and the first
                    ' matching caption wins.
                    If toggle.Text = caption Then Return toggle
                Next toggle
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Buttons As TogglePanelButton()
            Get
                Return Array.GetArray(Of TogglePanelButton)(Me.Controls)
            End Get
        End Property

        Public ReadOnly Property HasButtons As Boolean
            Get
                Return mHasButtons
            End Get
        End Property

        ' Methods
        Public Overrides Sub Update()
            MyBase.Update()

            For Each toggle In Me.Buttons
                toggle.Update()
            Next toggle
        End Sub

        Protected Overrides Sub OnItemClick(sender As Object, e As EventArgs)
            Try
                ' Only clicks on the row itself or its label change selection.
                If sender Is Me OrElse sender Is mLabel Then
                    If Convert.ToBoolean(Clicky, Not mHasButtons) Then Me.Selected = Not Me.Selected
                End If
            Catch ex As Exception
                WeldeMex.Aceit.Util.Exceptions.Exception.Display(ex)
            End Try
        End Sub

        Public Sub OnButtonChecked(sender As Object, e As EventArgs)
            Try
                For Each toggle In Me.Buttons
                    ' The sender already refreshed itself in its Checked setter, so only the other
                    ' buttons are updated.
                    If toggle IsNot sender Then toggle.Update()
                Next toggle
            Catch ex As Exception
                WeldeMex.Aceit.Util.Exceptions.Exception.Display(ex)
            End Try
        End Sub

    End Class

End Namespace
