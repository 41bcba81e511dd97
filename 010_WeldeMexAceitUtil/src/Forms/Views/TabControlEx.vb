Namespace Forms.Views

    ''' <summary>
    ''' The tab control that holds the pages of a MultiPageViewForm.
    ''' </summary>
    Public Class TabControlEx : Inherits TabControl
    End Class

End Namespace
