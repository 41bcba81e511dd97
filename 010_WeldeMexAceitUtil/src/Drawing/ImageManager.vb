' Keeps an ImageList whose images are tagged with integer flag values, so callers can add images,
' or composites of several images, under flags and later look up an image index by flags. Slot 0
' is a blank bitmap that lookups fall back to, and two parallel arrays map each tagged entry to
' its list position. Disposal releases the list, its images and any composites, after which
' lookups and tagged adds throw ObjectDisposedException.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic

Namespace Drawing
Public Class ImageManager
    Implements IDisposable

    Private mImageList As ImageList
    Private mWidth, mHeight As Integer
    Private mManagedImageCount As Integer
    ''' <summary>
    ''' Parallel to mImageFlagsArray; only entries 0 to mManagedImageCount - 1 are in use, and each
    ''' grows by one per tagged add.
    ''' </summary>
    Private mImageIndices() As Integer
    Private mImageFlagsArray() As Integer
    ''' <summary>
    ''' Composites built here are kept so Dispose can release them.
    ''' </summary>
    Private mCompositeBitmaps As New List(Of Image)

    Public Sub New()
        Me.New(16, 16, ColorDepth.Depth32Bit)
    End Sub

    Public Sub New(width As Integer, height As Integer)
        Me.New(width, height, ColorDepth.Depth32Bit)
    End Sub

    Public Sub New(width As Integer, height As Integer, colorDepth As ColorDepth)
        mWidth = width
        mHeight = height
        mImageList = New ImageList
        mImageList.ColorDepth = colorDepth
        mImageList.ImageSize = New Size(width, height)
        mImageList.TransparentColor = Color.Transparent
        ' Reserve slot 0 as invalid
        mImageList.Images.Add(New Bitmap(width, height))
    End Sub

    Public ReadOnly Property ImageList() As ImageList
        Get
            Return mImageList
        End Get
    End Property

    ''' <summary>
    ''' An exact flag match returns at once. Otherwise entries that pass the [Enum].IsSubset tests
    ''' replace the running best, and 0 is returned if none do. For example, with no tagged images
    ''' the loop does not run and 0 is returned.
    ''' </summary>
    Public Function GetImageIndex(flags As Integer) As Integer
        Dim flagsBest As Integer
        Dim imageIndexBest As Integer
        Dim imageIndex, index As Integer
        Dim itemFlags As Integer

        If Not mImageList Is Nothing Then
            imageIndexBest = 0
            For index = 0 To mManagedImageCount - 1
                itemFlags = mImageFlagsArray(index)
                imageIndex = mImageIndices(index)
                If itemFlags = flags Then
                    Return imageIndex
                ElseIf [Enum].IsSubset(flags, itemFlags) Then
                    ' flagsBest starts at 0, so this compares each candidate against the best so
                    ' far, beginning with no flags.
                    If [Enum].IsSubset(itemFlags, flagsBest) Then
                        flagsBest = itemFlags
                        imageIndexBest = imageIndex
                    End If
                    ' else no match
                End If
            Next
            Return imageIndexBest
        Else
            Throw New ObjectDisposedException(TypeName(Me))
        End If
    End Function

    Public Function Add(flags As Integer, image As Image) As Integer
        Dim index, lastIndex As Integer

        If Not mImageList Is Nothing Then
            ' A null image returns -1 and nothing is recorded, so the flag arrays stay in step
            ' with the list.
            index = Add(image)
            If index >= 0 Then
                mManagedImageCount += 1
                lastIndex = mManagedImageCount - 1
                ReDim Preserve mImageIndices(lastIndex)
                ReDim Preserve mImageFlagsArray(lastIndex)
                ' Equals index, since Add(image) has just appended to the end of the list.
                mImageIndices(lastIndex) = mImageList.Images.Count - 1
                mImageFlagsArray(lastIndex) = flags
            End If
            Return index
        Else
            Throw New ObjectDisposedException(TypeName(Me))
        End If
    End Function

    Public Function Add(flags As Integer, ParamArray imageArray() As Image) As Integer
        ' The composite is sized to this manager's image size.
        Dim composite As Image = Images.GetCompositeBitmap(mWidth, mHeight, imageArray)
        Dim index As Integer = Add(flags, composite)
        If index >= 0 Then mCompositeBitmaps.Add(composite)
        Return index
    End Function

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If disposing Then
            If Not mImageList Is Nothing Then
                For Each item As Image In mImageList.Images
                    item.Dispose()
                Next
                mImageList.Dispose()
                For Each composite As Image In mCompositeBitmaps
                    composite.Dispose()
                Next
                mCompositeBitmaps.Clear()
                ' Clearing the list reference is what makes later lookups and tagged adds throw
                ' ObjectDisposedException.
                mImageList = Nothing
                mImageIndices = Nothing
                mImageFlagsArray = Nothing
            End If
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Function Add(image As Image) As Integer
        If Not image Is Nothing Then
            mImageList.Images.Add(image)
            Return mImageList.Images.Count - 1
        Else
            Return -1
        End If
    End Function

    Protected Function Add(icon As Icon) As Integer
        If Not icon Is Nothing Then
            mImageList.Images.Add(icon)
            Return mImageList.Images.Count - 1
        Else
            Return -1
        End If
    End Function
End Class
End Namespace
