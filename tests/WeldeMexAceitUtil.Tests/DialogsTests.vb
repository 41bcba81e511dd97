Imports System.Windows.Forms
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Forms
Imports WeldeMex.Aceit.Util.Forms.Wizard
Imports WeldeMex.Aceit.Util.Progress
Imports Xunit

''' <summary>
''' The dialogs and controls, shown under Xvfb. A modal dialog is answered by a timer that works
''' the newest open form the way a user would.
''' </summary>
<Collection("Windows")>
Public Class DialogsTests

    Private Shared Function Answer(ByVal user As Action(Of Form)) As Timer
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   Dim forms As FormCollection = Application.OpenForms
                                   If forms.Count > 0 Then
                                       timer.Stop()
                                       user(forms(forms.Count - 1))
                                   End If
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub ExceptionDisplayPicksTheDialogForTheError()
        Dim shown As New List(Of String)
        Dim closeIt As Action(Of Form) = Sub(form)
                                             shown.Add(form.GetType().Name & ":" & form.Text)
                                             form.Close()
                                         End Sub
        Answer(closeIt)
        Exceptions.Exception.Display(New InvalidOperationException("Rates are missing"), "Inflation")
        Dim logged As New LoggedException("Import", Exceptions.ErrorSeverityEnum.Warning)
        logged.AddLogEntry("Row 3 has no year")
        logged.AddLogEntry("Row 9 has no rate")
        Answer(Sub(form)
                   Assert.Equal(2, Find(Of ListView)(form, "LogView").Items.Count)
                   closeIt(form)
               End Sub)
        Exceptions.Exception.Display(logged)
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("ErrorTraceForm", shown(0))
        Assert.StartsWith("ErrorLogForm", shown(1))
    End Sub

    <Fact>
    Public Sub InputDialogReturnsTheTypedTextOrNothingWhenCancelled()
        Answer(Sub(form)
                   Find(Of TextBox)(form, "InputTextBox").Text = "2024"
                   Find(Of Button)(form, "OK_Button").PerformClick()
               End Sub)
        Assert.Equal("2024", InputDialog.InputBox("Base year?", "Inflation", "2020", -1, -1, 4, Nothing))
        Answer(Sub(form) Find(Of Button)(form, "Cancel_Button").PerformClick())
        Assert.Null(InputDialog.InputBox("Base year?", "Inflation", "2020", -1, -1, 4, Nothing))
    End Sub

    <Fact>
    Public Sub LegacySplashAndAboutBoxShowWithoutALicence()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Using picture As New System.Drawing.Bitmap(40, 20)
            picture.Save(IO.Path.Combine(folder, "splash.png"))
        End Using
        Dim shown As String = Nothing
        Answer(Sub(form) shown = form.GetType().Name)
        Assert.True(New Legacy.Environment().DisplaySplash("splash.png", folder, 1))
        Assert.Equal("SplashScreen", shown)

        Using about As New Environment.AboutForm()
            about.Show()
            Assert.Equal("UNREGISTERED", Find(Of Label)(about, "SerialNumberLabel").Text)
            Assert.Equal("Version 8.1", Find(Of Label)(about, "VersionLabel").Text)
            Find(Of Button)(about, "LicenseButton").PerformClick()
        End Using
    End Sub

    Private Class TwoStepWizard : Inherits WizardForm
        Public ReadOnly First As WizardCardBase
        Public ReadOnly Second As WizardCardBase
        Public Sub New()
            First = New WizardCardBase(Me)
            Second = New WizardCardBase(Me)
            AddHandler First.CardLeaving, Sub(sender, e) e.NextCard = Second
            HasNext = True
            CanFinish = True
            SetActiveCard(First)
        End Sub
    End Class

    <Fact>
    Public Sub WizardMovesNextBackAndFinishes()
        Dim finished As Boolean
        Dim wizard As New TwoStepWizard()
        AddHandler wizard.WizardFinished, Sub() finished = True
        Answer(Sub(form)
                   Find(Of Button)(form, "NextButton").PerformClick()
                   Assert.Same(wizard.Second, wizard.ActiveCard)
                   Find(Of Button)(form, "BackButton").PerformClick()
                   Assert.Same(wizard.First, wizard.ActiveCard)
                   Assert.False(Find(Of Button)(form, "BackButton").Enabled)
                   Find(Of Button)(form, "FinishButton").PerformClick()
               End Sub)
        Assert.Equal(DialogResult.OK, wizard.ShowDialog())
        Assert.True(finished)
    End Sub

    <Fact>
    Public Sub ProgressMatrixAndControlsShowTheirData()
        Using progress As New ProgressForm(ProgressFeaturesFlags.Status, "Converting")
            progress.Show("Reading")
            Dim task As ProgressTask = progress.AddTask("Tables", True)
            task.Target = 4
            task.Value = 3
            Assert.Equal(2, progress.Tasks)
            Assert.Same(task, progress.FindTask("Tables"))
            progress.RemoveTask(task)
            Assert.Equal(1, progress.Tasks)
        End Using

        Dim data As New Matrix(Of String)("")
        data.RowCount = 2
        data.ColumnCount = 3
        data(1, 2) = "1.05"
        Using grid As New MatrixForm(Of String)("Rates", data, "2 years")
            grid.Show()
            Application.DoEvents()
            Dim view As DataGridView = Find(Of DataGridView)(grid, "GridView")
            Assert.Equal("1.05", CStr(view(2, 1).Value))
        End Using

        Using host As New Form(), picture As New PictureBox()
            host.Controls.Add(picture)
            Dim led As New Led(picture, LedColorEnum.Green, False)
            led.IsOn = True
            Assert.True(led.IsOn)
            led.Blink(10)
            Assert.Equal(LedColorEnum.Green, led.Color)
        End Using

        Using tree As New TreeListControl()
            tree.Columns.Add("Name")
            tree.Columns.Add("Cost")
            Dim node As TreeNode = tree.Tree.Nodes.Add("Airframe")
            node.Nodes.Add("Wing")
            tree(node, 1) = "120"
            Assert.Equal("120", tree(node, 1))
            Assert.Equal(2, tree.GetAllNodes().Count)
        End Using

        Using list As New TogglePanelList(Of String)(Function() {New TogglePanelButton("Include")})
            list.AddRange({"Labor", "Material"})
            Assert.Empty(list.SelectedItems)
            list.Panel("Material").Buttons(0).Checked = True
            Assert.Equal({"Material"}, list.SelectedItems)
        End Using

        Using combo As New AssociativeComboBox(Function(year) "Year " & CStr(year))
            combo.Refill({2020, 2024}, False)
            combo.Item = 2024
            combo.Refill()
            Assert.Equal(Of Object)(2024, combo.Item)
        End Using
    End Sub

    <Fact>
    Public Sub ViewsRenderWithDefaultLimitsAndGiveBackTheFlagsSet()
        Using form As New Views.SinglePanelViewForm("Rates", "rates", "", Nothing)
            Dim rate As New Views.NumericTextView("Rate")
            Dim share As New Views.EnumView(Of IO.FileShare)("Share", Views.EnumView(Of IO.FileShare).DisplayAsEnum.CheckBoxes)
            form.ViewContainerPanel.Views.AddRange(rate, share)
            share.Value = IO.FileShare.Read
            Assert.Equal(IO.FileShare.Read, share.Value)
        End Using
    End Sub

End Class
