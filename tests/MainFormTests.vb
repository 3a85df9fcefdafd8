Imports Microsoft.Win32

''' <summary>Each task of the program once, through frmMain as the program joins it.</summary>
Public Class MainFormTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own sample
    ''' database folder. Files that a test saves there, and rows it deletes, never reach another
    ''' test.
    ''' </summary>
    Private ReadOnly dir As String = NewDatabase()

    <Fact>
    Sub GeneralSettingsGiveAdminModeOnlyToAnAdmin()
        Dim admin As New cGeneralSettings
        ' ReadDBSettings takes a connection string and a user name. The admin flag comes from what
        ' the database holds for that user. The dicList entry is compared as the stored string
        ' "160", not as a number.
        admin.ReadDBSettings(ConnectionFor(dir), "Alice Admin")
        Assert.True(admin.AdminAccess)
        Assert.Equal("160", admin.dicList("tpoTotalWorkHoursMonth"))
        Dim member As New cGeneralSettings
        member.ReadDBSettings(ConnectionFor(dir), "Bob Member")
        Assert.False(member.AdminAccess)
    End Sub

    <Fact>
    Sub TaskCubeShowsTotalWorkInHoursPerMember()
        ' With the default arguments the task cube is loaded in admin mode, because the user is
        ' empty, so every member's rows are in the cube.
        Dim form As frmMain = LoadedMainForm(dir)
        form.subGridreports("Total Time per Member")
        ' Shown turns each grid row into "caption=value". The values are in hours, so a fraction
        ' such as 9.5 has to survive the conversion.
        Assert.Equal({"Alice Admin=7", "Bob Member=9.5", "Carol Member=3"}, Shown(form.TolapGrid1))
    End Sub

    <Fact>
    Sub MemberSeesOnlyOwnItems()
        ' Passing a user does two things: blnAdminModeForStatistics is set from user = "", so
        ' admin mode goes off, and the cube is loaded for that user. Only that member's row then
        ' remains.
        Dim form As frmMain = LoadedMainForm(dir, True, "Bob Member")
        form.subGridreports("Items Count by Member")
        Assert.Equal({"Bob Member=2"}, Shown(form.TolapGrid1))
    End Sub

    <Fact>
    Sub AppointmentCubeShowsDurationInHoursPerMember()
        ' With runTask False the appointment cube is loaded instead. The same report name then
        ' shows other totals, because the name picks the layout while the cube supplies the
        ' numbers.
        Dim form As frmMain = LoadedMainForm(dir, False)
        form.subGridreports("Total Time per Member")
        Assert.Equal({"Alice Admin=1.5", "Bob Member=4"}, Shown(form.TolapGrid1))
    End Sub

    <Fact>
    Sub EmptyTableGivesItsMessageAndNoCube()
        ' extraSql runs after the sample script, so the reported-task table starts empty while the
        ' other tables keep their rows.
        Dim empty As String = NewDatabase("DELETE FROM tReportedTasks;")
        Dim message As String = Nothing
        ' The hook has to be armed before loading, because the message box is modal. Its message
        ' loop runs the timer, which records the text and closes the box so that loading can go
        ' on. The box is found by its form's type name.
        WhenShown(Function(f) f.GetType().Name = "MessageBoxForm", Sub(f)
                                                                       message = f.Text
                                                                       f.Close()
                                                                   End Sub)
        Dim form As frmMain = LoadedMainForm(empty)
        Assert.NotNull(message)
        ' With no rows to load, the cube is left inactive.
        Assert.False(form.TolapCube1.Active)
    End Sub

    <Fact>
    Sub PredefinedViewLoadsIntoGridChartAndTitle()
        Dim form As frmMain = LoadedMainForm(dir)
        ' The views dialog is modal, so the row is chosen and Load is pressed from the timer hook
        ' while the toolbar click is still waiting.
        WhenShown(Function(f) TypeOf f Is frmPredefinedViews, Sub(f)
                                                                  Dim views As frmPredefinedViews = CType(f, frmPredefinedViews)
                                                                  views.lstViews.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Total Cost per Member").Selected = True
                                                                  views.cmdLoad.PerformClick()
                                                              End Sub)
        form.tsPredefinedViews.PerformClick()
        ' Loading a predefined view appends its name, in parentheses, to the base window title.
        Assert.Equal("Team TimeSheet OLAP Statistics - (Total Cost per Member)", form.Text)
        Assert.Equal({"Alice Admin=200.5", "Bob Member=250", "Carol Member=75.25"}, Shown(form.TolapGrid1))
        ' The chart holds the same three costs in a single row. Its columns pair each member with
        ' the measure.
        Assert.Equal({"200.5=250=75.25"}, Shown(form.TolapChart1))
        Assert.Equal({"Alice Admin | Total Cost", "Bob Member | Total Cost", "Carol Member | Total Cost"},
                     form.TolapChart1.Cells.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Sub PredefinedViewsBlankRowKeepsTheDialogAndCancelChangesNothing()
        Dim form As frmMain = LoadedMainForm(dir)
        Dim stillOpen As Boolean
        WhenShown(Function(f) TypeOf f Is frmPredefinedViews, Sub(f)
                                                                  Dim views As frmPredefinedViews = CType(f, frmPredefinedViews)
                                                                  ' The row with empty text is chosen and Load is
                                                                  ' pressed; the dialog must stay visible. Cancel then
                                                                  ' closes it without touching the main form.
                                                                  views.lstViews.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "").Selected = True
                                                                  views.cmdLoad.PerformClick()
                                                                  stillOpen = views.Visible
                                                                  views.cmdCancel.PerformClick()
                                                              End Sub)
        ' This test opens the same dialog from the menu item rather than from the toolbar button.
        form.PredefinedViewsToolStripMenuItem.PerformClick()
        Assert.True(stillOpen)
        Assert.Equal("Team TimeSheet OLAP Statistics", form.Text)
        Assert.Empty(Shown(form.TolapGrid1))
    End Sub

    <Fact>
    Sub SavedViewLoadsBackAfterEmptying()
        Dim form As frmMain = LoadedMainForm(dir)
        form.subGridreports("Total Cost per Project and Member")
        ' The rows are captured before saving so that the view loaded back later can be compared
        ' with them.
        Dim expected As String() = Shown(form.TolapGrid1)
        Dim file As String = Path.Combine(dir, "view.olapreport")
        ' The file name is preset on the dialog, and the hook presses OK once the modal dialog
        ' shows. The hook must be armed before the click.
        AnswerFileDialog(form.SaveFileDialog1, file)
        form.SaveOLAPViewAsToolStripMenuItem.PerformClick()
        Assert.True(IO.File.Exists(file))
        Dim saved As String = IO.File.ReadAllText(file)
        form.subGridreports("Total Time per Member")
        ' The toolbar save opens the dialog again. Answering Cancel must leave the earlier file
        ' exactly as it was, even though the grid now shows another report.
        AnswerFileDialog(form.SaveFileDialog1, Nothing)
        form.tsSaveView.PerformClick()
        Assert.Equal(saved, IO.File.ReadAllText(file))
        form.EmptyChartGridToolStripMenuItem.PerformClick()
        Assert.Empty(Shown(form.TolapGrid1))
        Assert.Empty(Shown(form.TolapChart1))
        ' Loading the file back restores the grid rows and also fills the chart, which was emptied
        ' before.
        AnswerFileDialog(form.OpenFileDialog1, file)
        form.LoadReportViewFromFileToolStripMenuItem.PerformClick()
        Assert.Equal(expected, Shown(form.TolapGrid1))
        Assert.NotEmpty(Shown(form.TolapChart1))
        form.EmptyChartGridToolStripMenuItem.PerformClick()
        ' Cancel on the toolbar open must leave the emptied grid empty.
        AnswerFileDialog(form.OpenFileDialog1, Nothing)
        form.tsOpenView.PerformClick()
        Assert.Empty(Shown(form.TolapGrid1))
    End Sub

    <Fact>
    Sub SynchronizeRebuildsTheChartFromTheGrid()
        Dim form As frmMain = LoadedMainForm(dir)
        ' The grid is built with the Items measure only. A second measure is then made visible
        ' directly on the grid, so synchronizing has to carry both measures over.
        form.ShowReportGrid2Dimensions1Measure("", "Reported By", "Items")
        form.TolapGrid1.Measures.FindByDisplayName("Total Cost").Visible = True
        form.tsSyncChartGrid.PerformClick()
        ' Synchronizing switches to the second tab (index 1) and copies the grid's column axis and
        ' active measures into the chart.
        Assert.Equal(1, form.tcOLAP.SelectedIndex)
        Assert.Equal({"Reported By"}, form.TolapChart1.AxesLayout.ColumnAxis.Select(Function(h) h.DisplayName))
        Assert.Equal({"Items", "Total Cost"}, form.TolapChart1.Measures.Where(Function(m) m.IsActive).Select(Function(m) m.DisplayName))
    End Sub

    <Fact>
    Sub CloseCubeEmptiesTheViewsAndDeactivatesTheCube()
        Dim form As frmMain = LoadedMainForm(dir)
        form.subGridreports("Total Cost per Member")
        form.CloseCubeToolStripMenuItem.PerformClick()
        Assert.False(form.TolapCube1.Active)
        Assert.Empty(Shown(form.TolapGrid1))
        Assert.Empty(Shown(form.TolapChart1))
    End Sub

    <Fact>
    Sub OfflineCubesLoadBackWithTheSameNumbers()
        Dim form As frmMain = LoadedMainForm(dir)
        ' Both save items are checked the same way. One writes a compressed cube and the other a
        ' plain one.
        For Each item As ToolStripMenuItem In {form.GenerateOfflineCubeToolStripMenuItem, form.SaveCubeUncompressedToolStripMenuItem}
            Dim file As String = Path.Combine(dir, item.Name & ".offlinecube")
            AnswerFileDialog(form.SaveFileDialog1, file)
            item.PerformClick()
            Dim head As Byte() = IO.File.ReadAllBytes(file).Take(2).ToArray()
            ' The assertion ties "this is the compressed item" to "the file starts with this fixed
            ' two-byte signature". The uncompressed file therefore must not start with it.
            Assert.Equal(item Is form.GenerateOfflineCubeToolStripMenuItem, head(0) = &H1F AndAlso head(1) = &H8B)
            ' A fresh form, whose load handler is never run, must open the file. It borrows the
            ' settings and the task flag through reflection.
            Dim other As New frmMain()
            SetField(other, "objGeneralSettings", GetField(form, "objGeneralSettings"))
            SetField(other, "blnRunTask", True)
            AnswerFileDialog(other.OpenFileDialog1, file)
            other.tsOpenSchema.PerformClick()
            other.subGridreports("Total Time per Member")
            ' The same totals as the database cube show that the file holds the cube's data.
            Assert.Equal({"Alice Admin=7", "Bob Member=9.5", "Carol Member=3"}, Shown(other.TolapGrid1))
            ' Cancel on loading an offline cube must leave the cube already loaded, and the grid,
            ' as they were.
            AnswerFileDialog(other.OpenFileDialog1, Nothing)
            other.LoadOfflineCubeToolStripMenuItem.PerformClick()
            Assert.Equal({"Alice Admin=7", "Bob Member=9.5", "Carol Member=3"}, Shown(other.TolapGrid1))
            ' After the file is deleted, Cancel on the same save item must not create it again.
            IO.File.Delete(file)
            AnswerFileDialog(form.SaveFileDialog1, Nothing)
            item.PerformClick()
            Assert.False(IO.File.Exists(file))
        Next
    End Sub

    <Fact>
    Sub UISettingsFilesAreWrittenOnClosingAndReadOnStart()
        Dim form As New frmMain()
        ' The grid is given a layout whose toolbox width is 321, so that this width can be found
        ' again in the files written on close.
        form.TolapGrid1.LoadDockFrom(WriteLayout(321))
        ' The closing handler is private, so it is called through reflection with a user close.
        CallPrivate(form, "frmMain_FormClosing", form, New FormClosingEventArgs(CloseReason.UserClosing, False))
        ' The settings folder is joined by plain concatenation, so GetSettingsFolder must end with
        ' a separator.
        Dim gridFile As String = GetSettingsFolder() & "GridUISettings.uinterface"
        Assert.True(File.Exists(gridFile))
        Assert.True(File.Exists(GetSettingsFolder() & "ChartUISettings.uinterface"))
        Dim again As New frmMain()
        ' A second form reads the files back. Saving its grid layout as XML shows whether the
        ' width survived.
        CallPrivate(again, "OpenUISettings")
        Dim saved As String = Path.GetTempFileName()
        again.TolapGrid1.SaveAsXml(saved)
        Assert.Contains("Width=""321""", File.ReadAllText(saved))
    End Sub

    ''' <summary>
    ''' Writes a minimal dock layout with one toolbox of the given width; each call uses a new temp
    ''' file.
    ''' </summary>
    Private Function WriteLayout(ByVal width As Integer) As String
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<Layout><Toolbox Dock=""Left"" Width=""" & width & """ /></Layout>")
        Return file
    End Function

    <Fact>
    Sub ExportSettingsGoToTheRegistryAndComeBack()
        Dim form As New frmMain()
        form.TolapChart1.OLAPExport.Options.Author = "Alice"
        CallPrivate(form, "SaveSettingsToRegistry")
        Assert.Equal("Alice", ReadFromRegistry(RegistryHive.CurrentUser, "Software\PeldeNor\TTO\ChartSettings", "Author", ""))
        ' These values are written directly, as if saved by an earlier run. The font is stored as
        ' one comma-separated string, and the assertion on 12 shows that its second field is read
        ' as the point size.
        WriteToRegistry(RegistryHive.CurrentUser, "Software\PeldeNor\TTO\GridSettings", "Title", "Monthly")
        WriteToRegistry(RegistryHive.CurrentUser, "Software\PeldeNor\TTO\GridSettings", "CellDataView.Font", "Arial,12,1,3")
        Dim again As New frmMain()
        CallPrivate(again, "ReadSettingsFromRegistry")
        Assert.Equal("Monthly", again.TolapGrid1.OLAPExport.Options.Title)
        Assert.Equal("Alice", again.TolapChart1.OLAPExport.Options.Author)
        Assert.Equal(12, again.TolapGrid1.OLAPExport.Options.CellDataView.Font.SizeInPoints)
        ' A font size with a fraction, where the decimal separator is a comma.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under this culture the decimal separator is a comma, which is also the field separator
        ' of the stored font string. The size 8.25 must still come back exactly, together with its
        ' style and unit.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            form.TolapChart1.OLAPExport.Options.CellMemberView.Font = New Drawing.Font("Arial", 8.25F, Drawing.FontStyle.Bold)
            CallPrivate(form, "SaveSettingsToRegistry")
            CallPrivate(again, "ReadSettingsFromRegistry")
            Dim font As Drawing.Font = again.TolapChart1.OLAPExport.Options.CellMemberView.Font
            Assert.Equal({8.25F, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point}, {font.SizeInPoints, font.Style, font.Unit})
        Finally
            ' The culture is restored in Finally, so a failed assertion cannot leave later tests
            ' running under it.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Sub ErrorShowsItsReportAndTheProgramGoesOn()
        Dim settings As New cGeneralSettings
        ' A folder that does not exist makes reading the settings fail. The error is shown in a
        ' report form instead of being thrown, so the call returns and the test can inspect the
        ' report.
        settings.ReadDBSettings(ConnectionFor("/no/such/folder"), "Alice Admin")
        ' Single also proves that exactly one error report is open.
        Dim report As frmErrorReport = Application.OpenForms.OfType(Of frmErrorReport)().Single()
        Assert.Contains("GeneralSettings.ReadDBSettings", report.txtReport.Text)
        ' The report has to carry the failing method's name and the line marker it recorded.
        Assert.Contains("Line: 120", report.txtReport.Text)
        report.Close()
    End Sub

    <Fact>
    Sub ResizingKeepsTheTabsUnderTheToolbar()
        Dim form As New frmMain()
        ' After the resize the tab control must start right at the toolbar's bottom. Its height
        ' must be the form height minus that bottom minus 32; for example, a toolbar bottom of 25
        ' gives 600 - 25 - 32 = 543.
        form.Size = New Drawing.Size(800, 600)
        Assert.Equal(form.tsOLAP.Bottom, form.tcOLAP.Top)
        Assert.Equal(600 - form.tsOLAP.Bottom - 32, form.tcOLAP.Height)
    End Sub

End Class
