Imports System.Text

Public MustInherit Class XmlDataObjectBase
    Inherits DataObjectBase

    ''' <summary>
    ''' When implemented in derived classes, applies the source XML to the components of a data object (this method is intended to be called from OnLoadingSource if overridden in a derived class)
    ''' </summary>
    ''' <param name="xmlString">The source XML to be applied</param>
    Public MustOverride Sub SetXml(ByVal xmlString As String)

    ''' <summary>
    ''' When implemented in derived classes, creates XML representing the state of a data object (this method is intended to be called from OnUpdatingSource if overridden in a derived class)
    ''' </summary>
    ''' <returns>The source XML</returns>
    Public MustOverride Function GetXml() As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal source As SourceBase)
        MyBase.New(source)
    End Sub

    Public Sub New(ByVal source As SourceBase, ByVal listenForSourceModifications As Boolean)
        MyBase.New(source, listenForSourceModifications)
    End Sub

    Protected Overridable ReadOnly Property Encoding As Encoding
        Get
            Return Text.Encoding.UTF8
        End Get
    End Property

    Protected Overrides Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
        If MyBase.OnLoadingSource(reloading, deep) Then
            Return True
        ElseIf deep AndAlso MyBase.Source IsNot Nothing Then
            SetXml(MyBase.Source.GetData(Me.Encoding))
            Return True
        End If
    End Function

    Protected NotOverridable Overrides Sub OnUpdatingSource()
        If MyBase.Source IsNot Nothing Then
            MyBase.Source.SetData(GetXml(), Me.Encoding)
        End If
    End Sub

End Class
