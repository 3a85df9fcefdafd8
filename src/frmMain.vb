Imports RadarSoft.WinForms
Imports RadarSoft.WinForms.Desktop
Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms.GridChart
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TolapCube1 = New RadarSoft.WinForms.Desktop.TOLAPCube
        Me.tcOLAP = New System.Windows.Forms.TabControl
        Me.tabGrid = New System.Windows.Forms.TabPage
        Me.TolapGrid1 = New RadarSoft.WinForms.Grid.TOLAPGrid
        Me.tabChart = New System.Windows.Forms.TabPage
        Me.TolapChart1 = New RadarSoft.WinForms.GridChart.TOLAPChart
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadReportViewFromFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveOLAPViewAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GenerateOfflineCubeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveCubeUncompressedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadOfflineCubeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseCubeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PredefinedViewsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EmptyChartGridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SynchronizeChartGridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsOLAP = New System.Windows.Forms.ToolStrip
        Me.tsOpenSchema = New System.Windows.Forms.ToolStripButton
        Me.tsOpenView = New System.Windows.Forms.ToolStripButton
        Me.tsSaveView = New System.Windows.Forms.ToolStripButton
        Me.tsPredefinedViews = New System.Windows.Forms.ToolStripButton
        Me.tsResetChartGrid = New System.Windows.Forms.ToolStripButton
        Me.tsSyncChartGrid = New System.Windows.Forms.ToolStripButton
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator
        Me.sep3 = New System.Windows.Forms.ToolStripSeparator
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ilReports = New System.Windows.Forms.ImageList(Me.components)
        Me.tcOLAP.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.tsOLAP.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.ViewsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1000, 24)
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadReportViewFromFileToolStripMenuItem, Me.SaveOLAPViewAsToolStripMenuItem, Me.ToolStripMenuItem1, Me.GenerateOfflineCubeToolStripMenuItem, Me.SaveCubeUncompressedToolStripMenuItem, Me.LoadOfflineCubeToolStripMenuItem, Me.ToolStripMenuItem2, Me.CloseCubeToolStripMenuItem, Me.ToolStripMenuItem3, Me.ExitToolStripMenuItem})
        Me.ViewsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PredefinedViewsToolStripMenuItem, Me.ToolStripSeparator1, Me.EmptyChartGridToolStripMenuItem, Me.ToolStripSeparator2, Me.SynchronizeChartGridToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "&Options"
        Me.LoadReportViewFromFileToolStripMenuItem.Name = "LoadReportViewFromFileToolStripMenuItem"
        Me.LoadReportViewFromFileToolStripMenuItem.Text = "Load Report View From File..."
        Me.SaveOLAPViewAsToolStripMenuItem.Name = "SaveOLAPViewAsToolStripMenuItem"
        Me.SaveOLAPViewAsToolStripMenuItem.Text = "Save OLAP View As..."
        Me.GenerateOfflineCubeToolStripMenuItem.Name = "GenerateOfflineCubeToolStripMenuItem"
        Me.GenerateOfflineCubeToolStripMenuItem.Text = "Generate Offline Cube..."
        Me.SaveCubeUncompressedToolStripMenuItem.Name = "SaveCubeUncompressedToolStripMenuItem"
        Me.SaveCubeUncompressedToolStripMenuItem.Text = "Save Cube Uncompressed..."
        Me.LoadOfflineCubeToolStripMenuItem.Name = "LoadOfflineCubeToolStripMenuItem"
        Me.LoadOfflineCubeToolStripMenuItem.Text = "Load Offline Cube..."
        Me.CloseCubeToolStripMenuItem.Name = "CloseCubeToolStripMenuItem"
        Me.CloseCubeToolStripMenuItem.Text = "Close Cube"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        Me.ViewsToolStripMenuItem.Name = "ViewsToolStripMenuItem"
        Me.ViewsToolStripMenuItem.Text = "&Views"
        Me.PredefinedViewsToolStripMenuItem.Name = "PredefinedViewsToolStripMenuItem"
        Me.PredefinedViewsToolStripMenuItem.Text = "Pre-defined Views..."
        Me.EmptyChartGridToolStripMenuItem.Name = "EmptyChartGridToolStripMenuItem"
        Me.EmptyChartGridToolStripMenuItem.Text = "Empty Chart/Grid"
        Me.SynchronizeChartGridToolStripMenuItem.Name = "SynchronizeChartGridToolStripMenuItem"
        Me.SynchronizeChartGridToolStripMenuItem.Text = "Synchronize Chart/Grid"
        '
        'tsOLAP
        '
        Me.tsOLAP.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsOpenSchema, Me.sep1, Me.tsOpenView, Me.tsSaveView, Me.sep2, Me.tsPredefinedViews, Me.sep3, Me.tsResetChartGrid, Me.tsSyncChartGrid})
        Me.tsOLAP.Location = New System.Drawing.Point(0, 24)
        Me.tsOLAP.Name = "tsOLAP"
        Me.tsOLAP.Size = New System.Drawing.Size(1000, 25)
        Me.tsOpenSchema.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsOpenSchema.Name = "tsOpenSchema"
        Me.tsOpenSchema.Text = "Load Offline Cube"
        Me.tsOpenView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsOpenView.Name = "tsOpenView"
        Me.tsOpenView.Text = "Load Report View"
        Me.tsSaveView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsSaveView.Name = "tsSaveView"
        Me.tsSaveView.Text = "Save OLAP View"
        Me.tsPredefinedViews.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsPredefinedViews.Name = "tsPredefinedViews"
        Me.tsPredefinedViews.Text = "Pre-defined Views"
        Me.tsResetChartGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsResetChartGrid.Name = "tsResetChartGrid"
        Me.tsResetChartGrid.Text = "Empty Chart/Grid"
        Me.tsSyncChartGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsSyncChartGrid.Name = "tsSyncChartGrid"
        Me.tsSyncChartGrid.Text = "Synchronize Chart/Grid"
        '
        'tcOLAP
        '
        Me.tcOLAP.Controls.Add(Me.tabGrid)
        Me.tcOLAP.Controls.Add(Me.tabChart)
        Me.tcOLAP.Location = New System.Drawing.Point(0, 49)
        Me.tcOLAP.Name = "tcOLAP"
        Me.tcOLAP.SelectedIndex = 0
        Me.tcOLAP.Size = New System.Drawing.Size(994, 640)
        Me.tcOLAP.TabIndex = 0
        '
        'tabGrid
        '
        Me.tabGrid.Controls.Add(Me.TolapGrid1)
        Me.tabGrid.Name = "tabGrid"
        Me.tabGrid.Text = "Grid"
        '
        'TolapGrid1
        '
        Me.TolapGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TolapGrid1.Name = "TolapGrid1"
        '
        'tabChart
        '
        Me.tabChart.Controls.Add(Me.TolapChart1)
        Me.tabChart.Name = "tabChart"
        Me.tabChart.Text = "Chart"
        '
        'TolapChart1
        '
        Me.TolapChart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TolapChart1.Name = "TolapChart1"
        '
        'ilReports
        '
        Me.ilReports.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ilReports.ImageSize = New System.Drawing.Size(16, 16)
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(1000, 720)
        Me.Controls.Add(Me.tcOLAP)
        Me.Controls.Add(Me.tsOLAP)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Team TimeSheet OLAP Statistics"
        Me.tcOLAP.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.tsOLAP.ResumeLayout(False)
        Me.tsOLAP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Private objGeneralSettings As cGeneralSettings
    ''' <summary>
    ''' Only a bare file name with no folder is stored here. A Const with no type takes String from
    ''' its literal.
    ''' </summary>
    Private Const DB_ACCESS = "TeamTimeSheet.mdb"
    ''' <summary>
    ''' A Const with no access modifier at class level is Private to frmMain.
    ''' </summary>
    Const TEAMPROJECTSADMIN = "TeamTimeSheetManager.exe"
    ''' <summary>
    ''' Declared As Long, so it holds a 64-bit whole number whatever its int prefix suggests. Dim at
    ''' class level makes it Private.
    ''' </summary>
    Dim intTotalMonthHours As Long
    ''' <summary>
    ''' The cube is created in InitializeComponent but never added to any Controls collection,
    ''' unlike the grid and chart.
    ''' </summary>
    Friend WithEvents TolapCube1 As RadarSoft.WinForms.Desktop.TOLAPCube
    ''' <summary>
    ''' Placed at y = 49, which is the 24-pixel menu plus the 25-pixel toolbar. Its size is fixed at
    ''' 994 x 640 with no Dock or Anchor set, so it does not resize with the 1000 x 720 client area.
    ''' </summary>
    Friend WithEvents tcOLAP As System.Windows.Forms.TabControl
    Friend WithEvents tabGrid As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Docked Fill inside tabGrid, so it always takes the whole Grid page.
    ''' </summary>
    Friend WithEvents TolapGrid1 As RadarSoft.WinForms.Grid.TOLAPGrid
    Friend WithEvents tabChart As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Docked Fill inside tabChart, the second page, so it takes the whole Chart page.
    ''' </summary>
    Friend WithEvents TolapChart1 As RadarSoft.WinForms.GridChart.TOLAPChart
    ''' <summary>
    ''' Set as the form's MainMenuStrip and placed at the top, 24 pixels high.
    ''' </summary>
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' In the Options drop-down, this separates the two view items from the three offline-cube
    ''' items.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Sits between Load Offline Cube and Close Cube in the Options drop-down.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveOLAPViewAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Sits just above Exit, the last Options item.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmptyChartGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SynchronizeChartGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Placed at y = 24, right under the menu strip, and spans the same 1000-pixel width.
    ''' </summary>
    Friend WithEvents tsOLAP As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' Its text reads "Load Offline Cube", whatever its name says.
    ''' </summary>
    Friend WithEvents tsOpenSchema As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsOpenView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSaveView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsResetChartGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSyncChartGrid As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' sep1 to sep3 split the toolbar into four groups: cube loading, view open/save, pre-defined
    ''' views, and chart/grid reset and sync.
    ''' </summary>
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GenerateOfflineCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadOfflineCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadReportViewFromFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' No filter, title or initial folder is set for this dialog in InitializeComponent.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SaveCubeUncompressedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PredefinedViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsPredefinedViews As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' The only object built with the components container, holding 16 x 16 images at 24-bit colour
    ''' depth.
    ''' </summary>
    Friend WithEvents ilReports As System.Windows.Forms.ImageList

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base class dispose even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose, not on the finalizer path where
            ' disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                ' Of everything created in InitializeComponent, only ilReports was passed this
                ' container, so it is what this call releases.
                components.Dispose()
            End If
        Finally
            ' The base Form dispose also disposes the child controls in Controls, namely tcOLAP,
            ' tsOLAP and MenuStrip1.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Strips at most one trailing "/" or "\": "C:\Reports\" gives "C:\Reports", while
    ''' "C:\Reports\\" keeps one backslash. An empty string comes back unchanged.
    ''' </summary>
    Public Function fncClearEndSlash(ByVal strPath As String) As String
        ' Any runtime error here is skipped and execution continues at the next statement, so this
        ' function never throws to its caller.
        On Error Resume Next
2100:
        ' Both separator styles are tested, so forward-slash and Windows-style paths are trimmed
        ' alike.
        If Strings.Right(strPath, 1) = "/" Or Strings.Right(strPath, 1) = "\" Then
2110:
            fncClearEndSlash = Strings.Left(strPath, Len(strPath) - 1)
        Else
2130:
            ' A Nothing path gives "" from Strings.Right, so it falls through to here and comes
            ' back as Nothing.
            fncClearEndSlash = strPath
        End If
        ' Clears Err so a caller that tests Err.Number does not see an error raised inside this
        ' function.
        Err.Clear()
    End Function

    ''' <summary>
    ''' FormClosing fires before the close is final, so settings are written even if the close is
    ''' later cancelled.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' UI settings are saved before the registry write, and neither call checks e.CloseReason
        ' or e.Cancel.
        SaveUISettings()
        SaveSettingsToRegistry()
    End Sub
End Class
