Option Compare Text

Namespace Environment
Public Class AboutForm
    Inherits System.Windows.Forms.Form

    'Constructor
    Public Sub New()

        'Set window configuration properties
        MyBase.New()
        InitializeComponent()

        'Set params to ACEIT components
        Me.Icon = WeldeMex.Aceit.Util.Environment.Application.SmallIcon()
        Me.AppIcon.Image = WeldeMex.Aceit.Util.Convert.ToImage(WeldeMex.Aceit.Util.Environment.Application.LargeIcon())

        'Set params to label components
        Me.Text = "About " & WeldeMex.Aceit.Util.Environment.Application.Title
        LongTitleLabel.Text = WeldeMex.Aceit.Util.Environment.Application.Description
        VersionLabel.Text = "Version " & WeldeMex.Aceit.Util.Environment.Application.AceitVersion
        DateLabel.Text = WeldeMex.Aceit.Util.Environment.Application.ReleaseDate.ToString(WeldeMex.Aceit.Util.Time.DateFormat)
        CopyrightLabel.Text = WeldeMex.Aceit.Util.Environment.Application.Copyright

        'Display or hide build number
        Dim sBuild As String = WeldeMex.Aceit.Util.Environment.Application.Build
        ' A Nothing or empty build string blanks the label, so no bare "Build " prefix is shown.
        If sBuild IsNot Nothing AndAlso sBuild.Length > 0 Then
            BuildLabel.Text = "Build " & sBuild
        Else
            BuildLabel.Text = String.Empty
        End If

        'Security
        Dim m_sSerial As String = Nothing
        If mActiveLicense IsNot Nothing Then
            m_sSerial = mActiveLicense.Serial
        End If
        ' Under Option Compare Text, Nothing compares equal to String.Empty, so a missing license
        ' and an empty or Nothing serial all show UNREGISTERED.
        If m_sSerial = String.Empty Then
            SerialNumberLabel.Text = "UNREGISTERED"
        Else
            SerialNumberLabel.Text = "Serial Number: " & m_sSerial
        End If


    End Sub

#Region " Mandatory Interfaces "

    Private Sub OnShowLicense(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseButton.Click
        Try
            If mActiveLicense IsNot Nothing Then
                mActiveLicense.DisplayAgreement()
            End If
        Catch exception As System.Exception
            WeldeMex.Aceit.Util.Exceptions.Exception.Display(exception)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' VB runs this initializer after MyBase.New and before the rest of the constructor body, so
    ''' the serial check above already sees the license.
    ''' </summary>
    Private mActiveLicense As WeldeMex.Aceit.Licenser.License = WeldeMex.Aceit.Util.Environment.Application.ActiveLicense

End Class
End Namespace
