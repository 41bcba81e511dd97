Option Compare Text

Namespace Progress
''' <summary>A simple progress form, using a Microsoft progress bar user-control.</summary>
Public Class ProgressForm
    Inherits Form

    'Member variables
    Dim mFeatures As ProgressFeaturesFlags
    ''' <summary>
    ''' Holds ProgressTask objects in display order. AddTask reads the last entry and RemoveTask
    ''' never drops the count below one, so there is always at least one task.
    ''' </summary>
    Dim mTasks As New ArrayList
    Dim mBorderSize As Integer
    Dim mPanelWidth As Integer

    'Constructors
    Public Sub New()
        ' No feature flags, so the Load handler hides both the status label and the cancel button.
        Me.New(0&, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal features As ProgressFeaturesFlags)
        Me.New(features, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal features As ProgressFeaturesFlags, ByVal action As String)
        Me.New(features, action, Nothing)
    End Sub

    Public Sub New(ByVal features As ProgressFeaturesFlags, ByVal smallIcon As System.Drawing.Icon)
        Me.New(features, Nothing, smallIcon)
    End Sub

    Public Sub New(ByVal features As ProgressFeaturesFlags, ByVal action As String, ByVal smallIcon As System.Drawing.Icon)
        MyBase.New()

        'NOTE: This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add the initial task (if any)
        mTasks.Add(New ProgressTask(action, Me))

        'Save the features
        mFeatures = features

        'Change the title and icon (if any)
        If action IsNot Nothing AndAlso action.Length > 0 Then Me.Text = action
        If smallIcon IsNot Nothing Then Me.Icon = smallIcon

        'Save the original border size (should be same for all tasks)
        mBorderSize = CloseButton.Top - TaskPanel.Bottom

        'Save the initial panel size
        mPanelWidth = TaskPanel.Width
    End Sub

    'Properties
    Public ReadOnly Property Features() As ProgressFeaturesFlags
        Get
            Return mFeatures
        End Get
    End Property

    ''' <summary>
    ''' This is a count, not a collection. Use the default Task property to reach entries.
    ''' </summary>
    Public ReadOnly Property Tasks() As Integer
        Get
            Return mTasks.Count
        End Get
    End Property
    Default Public ReadOnly Property Task(ByVal index As Integer) As ProgressTask
        Get
            Return mTasks(index)
        End Get
    End Property

    'Methods
    Public Function AddTask(ByVal name As String, ByVal showStatus As Boolean) As ProgressTask
        'Start adding controls
        Me.SuspendLayout()
        ' New rows go below the last task, whose panel Bottom sets the new Top.
        Try
            Dim i As Integer

            'Get the last task
            Dim lastTask As ProgressTask = Me.Task(mTasks.Count - 1)

            'Add a new panel
            Dim newPanel As New System.Windows.Forms.Panel
            ' The panel starts at zero height and grows per control. With a status line it is
            ' 16+8+16+8 = 48; without one it is 24.
            newPanel.Size = New Size(mPanelWidth, 0)
            newPanel.Location = New Point(lastTask.Panel.Left, lastTask.Panel.Bottom + mBorderSize)
            Me.Controls.Add(newPanel)

            'Add the status label (if any)
            Dim newStatusLabel As System.Windows.Forms.Label
            If showStatus Then
                newStatusLabel = New System.Windows.Forms.Label
                newStatusLabel.Size = StatusLabel.Size
                newStatusLabel.Location = New Point(0, 0)
                newStatusLabel.Text = name
                newPanel.Controls.Add(newStatusLabel)

                'Update the task panel to fit the status label
                With newPanel
                    .Height += newStatusLabel.Height + mBorderSize
                End With
            End If

            'Add a progress bar
            Dim newProgressBar As New System.Windows.Forms.ProgressBar
            ' Sizes are copied from the designer controls so every row matches the first.
            newProgressBar.Size = ProgressBar.Size
            newProgressBar.Location = New Point(0, newPanel.Height)
            newProgressBar.Step = 1
            newPanel.Controls.Add(newProgressBar)

            'Update the task panel to fit the progress bar
            With newPanel
                .Height += newProgressBar.Height + mBorderSize
            End With

            'Update the bottom of the form
            i = newPanel.Bottom - lastTask.Panel.Bottom
            ' i is the gap plus the new panel height. For example, last bottom 48 gives new top 56
            ' and bottom 104, so i = 56.
            With CloseButton
                .Top += i
            End With
            Me.Height += i

            'Add the new task
            Dim newTask As New ProgressTask(name, Me, newPanel, newProgressBar, newStatusLabel)
            mTasks.Add(newTask)

            'Return 
            Return newTask
        Finally
            'Resume updates
            Me.ResumeLayout()
            ' Repaints at once rather than waiting for the message loop.
            Me.Refresh()
        End Try
    End Function

    Public Sub RemoveTask(ByVal task As ProgressTask)
        Dim idx As Integer = mTasks.IndexOf(task)
        ' A task not in the list is ignored, and the last remaining task is never removed.
        If mTasks.Count > 1 AndAlso idx >= 0 Then
            'Update the form when all done
            Me.SuspendLayout()
            Try
                Dim i As Integer

                'Remove the task
                mTasks.RemoveAt(idx)

                'Adjust the bottom of all subsequent tasks
                Dim offset As Integer = task.Panel.Height + mBorderSize
                ' The vacated slot is the panel height plus one gap. Later panels and the button
                ' move up by it.
                Me.Controls.Remove(task.Panel)
                task.Panel.Dispose()
                ' After RemoveAt, idx already points at the task that followed the removed one.
                For i = idx To mTasks.Count - 1
                    With Me.Task(i).Panel
                        .Top -= offset
                    End With
                Next i

                'Update the form size
                With CloseButton
                    .Top -= offset
                End With
                Me.Height -= offset
            Finally
                'Resume updates
                Me.ResumeLayout()
                Me.Refresh()
            End Try
        End If
    End Sub

    Public Function FindTask(ByVal name As String) As ProgressTask
        Dim t As ProgressTask

        For Each t In mTasks
            ' Option Compare Text makes this match case-insensitively. With no match the function
            ' returns Nothing.
            If t.Name = name Then Return t
        Next
    End Function

    Public Overloads Sub Show(ByVal status As String)
        'Set the initial task status 
        Me.Task(0).Status = status

        'Make the form visible
        MyBase.Show()
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Make sure the controls have drawn
            Application.DoEvents()

            'Save the original border size (should be same for all tasks)
            mBorderSize = CloseButton.Top - TaskPanel.Bottom

            'Save the initial panel size
            mPanelWidth = TaskPanel.Width

            'Adjust for hide status
            If (mFeatures And ProgressFeaturesFlags.Status) = 0 Then
                'Get the status panel height
                Dim h As Integer = ProgressBar.Top - StatusLabel.Top

                'Hide the status label and position the progress bar in it's place
                StatusLabel.Visible = False
                ' With designer values h = 24 - 0 = 24, and the panel shrinks from 40 to 16.
                ProgressBar.Top = StatusLabel.Top

                'Adjust the task panel size
                With TaskPanel
                    .Height -= h
                End With

                'Adjust the bottom of the form
                With CloseButton
                    .Top -= h
                End With
                Me.Height -= h
            End If

            'Adjust for hide cancel
            If (mFeatures And ProgressFeaturesFlags.Cancel) = 0 Then
                'Bottom of form = bottom of task panel
                CloseButton.Visible = False
                CloseButton.Enabled = False
                ' Only the button height is removed, so one gap stays below the last panel.
                Me.Height -= CloseButton.Height
            End If
        Catch ex As Exception
            Call Exceptions.Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnFormActivated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        Try
            'Refresh the form when initially displayed
            Me.Refresh()
        Catch ex As Exception
            Call Exceptions.Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnCancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            CloseButton.Enabled = False
            ' This closes the form when it was shown with ShowDialog. The button is disabled first
            ' so repeat clicks do nothing.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Call Exceptions.Exception.Display(ex)
        End Try
    End Sub

End Class
End Namespace
