Imports RadarSoft.WinForms
Imports RadarSoft.WinForms.Desktop
Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms.GridChart
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private objGeneralSettings As cGeneralSettings
    Private Const DB_ACCESS = "TeamTimeSheet.mdb"
    Const TEAMPROJECTSADMIN = "TeamTimeSheetManager.exe"
    Dim intTotalMonthHours As Long
    Friend WithEvents TolapCube1 As RadarSoft.WinForms.Desktop.TOLAPCube
    Friend WithEvents tcOLAP As System.Windows.Forms.TabControl
    Friend WithEvents tabGrid As System.Windows.Forms.TabPage
    Friend WithEvents TolapGrid1 As RadarSoft.WinForms.Grid.TOLAPGrid
    Friend WithEvents tabChart As System.Windows.Forms.TabPage
    Friend WithEvents TolapChart1 As RadarSoft.WinForms.GridChart.TOLAPChart
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveOLAPViewAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmptyChartGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SynchronizeChartGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsOLAP As System.Windows.Forms.ToolStrip
    Friend WithEvents tsOpenSchema As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsOpenView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSaveView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsResetChartGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSyncChartGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GenerateOfflineCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadOfflineCubeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadReportViewFromFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SaveCubeUncompressedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PredefinedViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsPredefinedViews As System.Windows.Forms.ToolStripButton
    Friend WithEvents ilReports As System.Windows.Forms.ImageList

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base class dispose even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose, not on the finalizer path where
            ' disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        SaveUISettings()
        SaveSettingsToRegistry()
    End Sub
End Class
