Imports System.Windows.Forms

Namespace Progress

#Region "  arguments  "
    ''' <summary>
    ''' Progress report carrying a state, an optional message and counts. It passes Nothing to the
    ''' cancel-args base.
    ''' </summary>
    Public Class ProgressEventArgs
        Inherits Events.CancelEventArgs

        Public ReadOnly Message As String
        Public ReadOnly State As ProgressStateEnum
        Public ReadOnly Total As Long
        Public ReadOnly Processed As Long
        Public ReadOnly Percent As Decimal

        Public Sub New(ByVal state As ProgressStateEnum)
            MyBase.New(Nothing)
            Me.State = state
        End Sub

        Public Sub New(ByVal state As ProgressStateEnum, ByVal message As String)
            MyBase.New(Nothing)
            Me.State = state
            Me.Message = message
        End Sub

        Public Sub New(ByVal state As ProgressStateEnum, ByVal message As String, ByVal total As Long, ByVal processed As Long)
            MyBase.New(Nothing)
            Me.State = state
            Me.Message = message
            Me.Total = total
            Me.Processed = processed
            ' Percent is a fraction, not a percentage: 25 processed of 200 gives 0.125. Total must
            ' be non-zero, since a zero divisor gives a non-finite Double that CDec rejects.
            Percent = CDec(processed / total)
        End Sub

        Public Sub New(ByVal state As ProgressStateEnum, ByVal message As String, ByVal total As Long, ByVal processed As Long, ByVal percent As Decimal)
            MyBase.New(Nothing)
            Me.State = state
            Me.Message = message
            Me.Total = total
            Me.Processed = processed
            Me.Percent = percent
        End Sub

        Public Sub New(ByVal state As ProgressStateEnum, ByVal total As Long, ByVal processed As Long)
            MyBase.New(Nothing)
            Me.State = state
            Me.Total = total
            Me.Processed = processed
            Percent = CDec(processed / total)
        End Sub

        Public Sub New(ByVal state As ProgressStateEnum, ByVal total As Long, ByVal processed As Long, ByVal percent As Decimal)
            MyBase.New(Nothing)
            Me.State = state
            Me.Total = total
            Me.Processed = processed
            Me.Percent = percent
        End Sub
    End Class
#End Region

#Region "  Internal Classes  "

    ''' <summary>
    ''' Drives one progress bar and an optional status label. Callers set Target, optionally Steps,
    ''' then call Step or set Value.
    ''' </summary>
    Public Class ProgressTask

#Region "  Vars, Constructors  "
        Private mName As String
        Private mParent As ProgressForm

        Private mPanel As Panel
        Private mProgressBar As ProgressBar
        Private mStatusLabel As Label


        Private mTarget As Integer
        ''' <summary>
        ''' -1 means no step count has been set since the last Target change.
        ''' </summary>
        Private mSteps As Integer = -1
        ''' <summary>
        ''' NaN makes Step do nothing, until the constructor, Target or Steps sets a number.
        ''' </summary>
        Private mIncrement As Double = Double.NaN
        Private mValue As Double = Double.NaN

        Friend Sub New(ByVal name As String, ByVal parent As ProgressForm)
            ' Parent must not be Nothing here, because its controls are read before the checks.
            Me.New(name, parent, parent.TaskPanel, parent.ProgressBar, parent.StatusLabel)
        End Sub
        Friend Sub New(ByVal name As String, ByVal parent As ProgressForm, ByVal panel As Panel, ByVal progressBar As ProgressBar, ByVal statusLabel As Label)
            MyBase.New()
            mParent = parent
            If panel Is Nothing Then Throw New ArgumentNullException("panel")
            If progressBar Is Nothing Then Throw New ArgumentNullException("progressBar")
            mName = name
            mPanel = panel
            mProgressBar = progressBar
            mStatusLabel = statusLabel
            ' Starts from the bar's current position and maximum, stepping by 1.
            mValue = mProgressBar.Value
            mTarget = mProgressBar.Maximum
            mIncrement = 1
        End Sub
#End Region

#Region "  Public API  "
        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Parent() As ProgressForm
            Get
                Return mParent
            End Get
        End Property

        'This property sets the value of the task's progress bar.
        Public Property Value() As Integer
            Get
                Return mProgressBar.Value
            End Get
            Set(ByVal value As Integer)
                mValue = value
                mProgressBar.Value = value
                ' Processes pending window messages so the bar repaints while work runs on the UI
                ' thread. Other queued input, such as clicks, is processed too.
                Application.DoEvents()
            End Set
        End Property

        'This property sets the ending value for the task's progress bar.
        Public Property Target() As Integer
            Get
                Return mTarget
            End Get
            Set(ByVal value As Integer)
                mSteps = -1
                mTarget = value
                mProgressBar.Maximum = value
                ' Step moves by 1 only while the target lies ahead of the current value; otherwise
                ' NaN turns Step off.
                If mTarget > mValue Then
                    mIncrement = 1
                Else
                    mIncrement = Double.NaN
                End If
            End Set
        End Property

        Public Property Steps() As Integer
            Get
                Return mSteps
            End Get
            Set(ByVal value As Integer)
                mSteps = value
                If mTarget > 0 Then
                    If mSteps > 0 Then
                        ' Spreads the remaining distance over the steps: target 100, value 20 and
                        ' 4 steps give 20 per step.
                        mIncrement = (mTarget - mValue) / mSteps
                    Else
                        ' Zero or negative steps jump straight to the target. Nothing changes
                        ' while the target is not positive.
                        mIncrement = 0
                        mValue = mTarget
                        mProgressBar.Value = Target
                    End If
                End If
            End Set
        End Property

        'This property sets the text below the task's progress bar.
        Public Property Status() As String
            Get
                If Not mStatusLabel Is Nothing Then Return mStatusLabel.Text
                Return Nothing
            End Get
            Set(ByVal value As String)
                ' The label is optional. Refreshing the panel shows the text at once.
                If Not mStatusLabel Is Nothing Then
                    mStatusLabel.Text = value
                    mPanel.Refresh()
                End If
            End Set
        End Property

#End Region

#Region "  Private API  "
        Friend ReadOnly Property Panel() As Panel
            Get
                Return mPanel
            End Get
        End Property

        Friend ReadOnly Property ProgressBar() As ProgressBar
            Get
                Return mProgressBar
            End Get
        End Property

        Friend ReadOnly Property StatusLabel() As Label
            Get
                Return mStatusLabel
            End Get
        End Property

#End Region

#Region "  Methods  "

        Public Sub [Step]()
            ' The sum is converted to Integer and capped at the bar's maximum, and Value stores
            ' that whole number. Fractions are lost each step: target 10, value 0 and 3 steps
            ' (3.33 each) go 3, 6, 9.
            If Not Double.IsNaN(mIncrement) Then Value = Math.Min(CInt(mValue + mIncrement), mProgressBar.Maximum)
        End Sub

#End Region

    End Class

#End Region

End Namespace
