Imports Xceed.FileSystem
Imports Xceed.Zip

Friend Class ProgressCatcher
    Implements IDisposable

    ''' <summary>
    ''' The shared constructor calls [Global].InitializeXceed once, before the first instance is
    ''' created or any shared member is used.
    ''' </summary>
    Shared Sub New()
        [Global].InitializeXceed()
    End Sub

    ''' <summary>
    ''' Only the handlers chosen by flags are attached to the new ZipEvents; for example, flags =
    ''' ReadingZip Or BuildingZip (value 3) attaches both. The Events property exposes this object
    ''' so it can be handed to the zip operation.
    ''' </summary>
    Public Sub New(ByVal flags As EventFlags, ByVal callback As ProgressionCallback)
        mCallback = callback
        mEvents = New ZipEvents
        If (flags And EventFlags.BuildingZip) Then
            AddHandler Me.mEvents.BuildingZipByteProgression, AddressOf Me.OnBuildingZipByteProgression
        End If
        If (flags And EventFlags.ReadingZip) Then
            AddHandler Me.mEvents.ReadingZipItemProgression, AddressOf Me.OnReadingZipItemProgression
        End If
    End Sub

    Private mCallback As ProgressionCallback
    Private mEvents As New ZipEvents

    Public ReadOnly Property Events As ZipEvents
        Get
            Return mEvents
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Both handlers share this state. mTotal is taken from the first event only, and mPercent
    ''' holds the last percent that was reported.
    ''' </summary>
    Private mIsInitialized As Boolean
    Private mTotal, mProcessed As Long
    Private mPercent As Byte

    ''' <summary>
    ''' The callback fires only when the percent changes. Events at 10, 10 and 11 percent give two
    ''' calls. Because mPercent starts at 0, events at 0 percent give none.
    ''' </summary>
    Private Sub OnBuildingZipByteProgression(ByVal sender As Object, ByVal e As ByteProgressionEventArgs)
        ' Any exception, including one thrown by mCallback, is caught here and discarded, so it
        ' never reaches the code that raised the event.
        Try
            If Not mIsInitialized Then
                mIsInitialized = True
                mTotal = e.AllFilesBytes.Total
            End If
            mProcessed = e.AllFilesBytes.Processed
            If mPercent <> e.AllFilesBytes.Percent Then
                mPercent = e.AllFilesBytes.Percent
                mCallback.Invoke(mTotal, e.AllFilesBytes.Processed, mPercent)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same once-only total and change-only reporting as the byte handler, but counts
    ''' items instead of bytes.
    ''' </summary>
    Private Sub OnReadingZipItemProgression(ByVal sender As Object, ByVal e As ItemProgressionEventArgs)
        Try
            If Not mIsInitialized Then
                mIsInitialized = True
                mTotal = e.AllItems.Total
            End If
            mProcessed = e.AllItems.Processed
            If mPercent <> e.AllItems.Percent Then
                mPercent = e.AllItems.Percent
                mCallback.Invoke(mTotal, e.AllItems.Processed, mPercent)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' It releases nothing, so the handlers stay attached to mEvents after Dispose.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
    End Sub

    <Flags()> _
    Public Enum EventFlags
        ReadingZip = 1
        BuildingZip = 2
    End Enum

    ''' <summary>
    ''' The percent arrives as the Byte held in mPercent, widened to Decimal.
    ''' </summary>
    Public Delegate Sub ProgressionCallback(total As Long, processed As Long, percent As Decimal)
End Class
