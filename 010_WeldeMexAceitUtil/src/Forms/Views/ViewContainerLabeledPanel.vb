' A panel that can put a fixed-width label at the top-left of the base working area. It sends its
' text to that label and keeps the label's enabled state in step with the panel. It reports a
' narrower working area so other content sits to the right of the label.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Forms.Views

    Public Class ViewContainerLabeledPanel
        Inherits ViewContainerPanel

        Private mLabel As Label

        Public Sub New(ByVal labelWidth As Integer)
            Me.New(Nothing, labelWidth)
        End Sub

        Public Sub New(ByVal owner As IViewContainer, ByVal labelWidth As Integer)
            MyBase.New(owner)

            ' With zero or negative width no label is created, so text reads Nothing, text writes
            ' are dropped, and the base working area is used unchanged.
            If labelWidth > 0 Then
                ' Calls the base explicitly, so the label takes the full height of the unreduced
                ' area.
                Dim x As Rectangle = MyBase.GetWorkingArea()
                mLabel = New Label
                mLabel.Location = New Point(x.Left, x.Top)
                mLabel.Size = New Size(labelWidth, x.Height)
                mLabel.Anchor = (AnchorStyles.Top Or AnchorStyles.Left)
                Me.Controls.Add(mLabel)
            End If
        End Sub

        Protected Overrides Property _Text() As String
            Get
                Dim result As String = Nothing
                If mLabel IsNot Nothing Then
                    result = mLabel.Text
                End If
                Return result
            End Get
            Set(ByVal value As String)
                If mLabel IsNot Nothing Then
                    mLabel.Text = value
                End If
            End Set
        End Property

        Protected Overrides Property _Enabled() As Boolean
            Get
                Return Me.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.Enabled = value
                If mLabel IsNot Nothing Then
                    mLabel.Enabled = value
                End If
            End Set
        End Property

        Public Overrides Function GetWorkingArea() As System.Drawing.Rectangle
            If mLabel IsNot Nothing Then
                ' Right is in panel coordinates and includes a 4-pixel gap; e.g. base left 10,
                ' width 100 gives Right 110, so l is 114.
                Dim l As Integer = mLabel.Right + 4
                Return Drawing.Rectangle.GetRelativeArea(MyBase.GetWorkingArea(), l, 0, 0 - l, 0)
            Else
                Return MyBase.GetWorkingArea()
            End If
        End Function

    End Class

End Namespace
