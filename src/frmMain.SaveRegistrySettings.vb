' Saves the export settings of the grid control and the chart control by passing each setting, as
' a key and a value, to WriteGridSettings or WriteChartSettings. SaveSettingsToRegistry reads
' TolapGrid1.OLAPExport first and then TolapChart1.OLAPExport, and uses the same list of keys for
' each: the export skin, the document options, and six cell views that each add alignment, colours
' and a font. Enums are stored as their Integer value, colours as the decimal text of their ARGB
' integer, and fonts as the text that FontToString returns, so code that restores them has to undo
' the same conversions. Errors are skipped statement by statement and cleared at the end, so a
' failed write does not stop the writes after it.
Imports System.Math
Imports RadarSoft.WinForms.Grid
Imports RadarSoft.WinForms
Imports RadarSoft.Common
Imports RadarSoft.WinForms.GridChart
Imports Microsoft.Win32

''' -----------------------------------------------------------------------------
''' <summary>
''' Main form of the sample OLAP application
''' </summary>
''' -----------------------------------------------------------------------------
Partial Public Class frmMain
   Inherits System.Windows.Forms.Form

#Region " functions for working with the registry "
   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' save the grid and chart settings to the registry
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Private Sub SaveSettingsToRegistry()
      ' With Resume Next, a statement that raises an error is abandoned and execution goes on with
      ' the next statement, so one bad property read or failed write loses only that one key. The
      ' Err object keeps the last error until the Err.Clear at the end.
      On Error Resume Next

      ' Grid settings are written first, and every key here appears again with the same spelling
      ' in the chart block, so the two key sets match one for one.
      With TolapGrid1
         ' CInt stores the enum as its underlying number, so the saved value depends on the
         ' numeric value the library gives each member, not on the member's name.
         WriteGridSettings("Skin", CInt(.OLAPExport.Skin))
         ' Author and Title are passed as strings, and the two Print flags below as Booleans, with
         ' no conversion here; their stored form is whatever WriteGridSettings makes of them.
         WriteGridSettings("Author", .OLAPExport.Options.Author)
         WriteGridSettings("Title", .OLAPExport.Options.Title)
         ' PageOrientation, PageBreakeMode and Unit are enums too and are stored as integers; each
         ' key is spelled exactly like the option property it comes from.
         WriteGridSettings("PageOrientation", CInt(.OLAPExport.Options.PageOrientation))
         WriteGridSettings("PageBreakeMode", CInt(.OLAPExport.Options.PageBreakeMode))
         WriteGridSettings("PrintColCaptions", .OLAPExport.Options.PrintColCaptions)
         WriteGridSettings("PrintRowCaptions", .OLAPExport.Options.PrintRowCaptions)
         WriteGridSettings("Unit", CInt(.OLAPExport.Options.Unit))

         ' Each cell view saves the same six values in the same order: two alignment enums as
         ' integers, then the background, border and fore colours as ARGB text, then the font
         ' through FontToString. Each key is the view name, a dot, and the property name, for
         ' example CellCaptionView.AlignLine.
         WriteGridSettings("CellCaptionView.AlignLine", CInt(.OLAPExport.Options.CellCaptionView.AlignLine))
         WriteGridSettings("CellCaptionView.AlignText", CInt(.OLAPExport.Options.CellCaptionView.AlignText))
         ' ToArgb packs alpha, red, green and blue into one signed Integer, so opaque colours come
         ' out negative: opaque red is &HFFFF0000, which ToString writes as -65536, and opaque
         ' white gives -1. Parsing the text back and passing it to Color.FromArgb gives the same
         ' colour.
         WriteGridSettings("CellCaptionView.Background", .OLAPExport.Options.CellCaptionView.Background.ToArgb.ToString())
         WriteGridSettings("CellCaptionView.BorderColor", .OLAPExport.Options.CellCaptionView.BorderColor.ToArgb.ToString())
         ' This key has a lowercase "font", unlike the other views, and the chart block uses the
         ' same spelling, so a reader of this value must ask for it exactly as written here.
         WriteGridSettings("CellCaptionView.font", FontToString(.OLAPExport.Options.CellCaptionView.Font))
         WriteGridSettings("CellCaptionView.ForeColor", .OLAPExport.Options.CellCaptionView.ForeColor.ToArgb.ToString())

         WriteGridSettings("CellDataTotalView.AlignLine", CInt(.OLAPExport.Options.CellDataTotalView.AlignLine))
         WriteGridSettings("CellDataTotalView.AlignText", CInt(.OLAPExport.Options.CellDataTotalView.AlignText))
         WriteGridSettings("CellDataTotalView.Background", .OLAPExport.Options.CellDataTotalView.Background.ToArgb.ToString())
         WriteGridSettings("CellDataTotalView.BorderColor", .OLAPExport.Options.CellDataTotalView.BorderColor.ToArgb.ToString())
         WriteGridSettings("CellDataTotalView.Font", FontToString(.OLAPExport.Options.CellDataTotalView.Font))
         WriteGridSettings("CellDataTotalView.ForeColor", .OLAPExport.Options.CellDataTotalView.ForeColor.ToArgb.ToString())


         WriteGridSettings("CellDataView.AlignLine", CInt(.OLAPExport.Options.CellDataView.AlignLine))
         WriteGridSettings("CellDataView.AlignText", CInt(.OLAPExport.Options.CellDataView.AlignText))
         WriteGridSettings("CellDataView.Background", .OLAPExport.Options.CellDataView.Background.ToArgb.ToString())
         WriteGridSettings("CellDataView.BorderColor", .OLAPExport.Options.CellDataView.BorderColor.ToArgb.ToString())
         WriteGridSettings("CellDataView.Font", FontToString(.OLAPExport.Options.CellDataView.Font))
         WriteGridSettings("CellDataView.ForeColor", .OLAPExport.Options.CellDataView.ForeColor.ToArgb.ToString())


         WriteGridSettings("CellGroupView.AlignLine", CInt(.OLAPExport.Options.CellGroupView.AlignLine))
         WriteGridSettings("CellGroupView.AlignText", CInt(.OLAPExport.Options.CellGroupView.AlignText))
         WriteGridSettings("CellGroupView.Background", .OLAPExport.Options.CellGroupView.Background.ToArgb.ToString())
         WriteGridSettings("CellGroupView.BorderColor", .OLAPExport.Options.CellGroupView.BorderColor.ToArgb.ToString())
         WriteGridSettings("CellGroupView.Font", FontToString(.OLAPExport.Options.CellGroupView.Font))
         WriteGridSettings("CellGroupView.ForeColor", .OLAPExport.Options.CellGroupView.ForeColor.ToArgb.ToString())

         WriteGridSettings("CellMemberTotalView.AlignLine", CInt(.OLAPExport.Options.CellMemberTotalView.AlignLine))
         WriteGridSettings("CellMemberTotalView.AlignText", CInt(.OLAPExport.Options.CellMemberTotalView.AlignText))
         WriteGridSettings("CellMemberTotalView.Background", .OLAPExport.Options.CellMemberTotalView.Background.ToArgb.ToString())
         WriteGridSettings("CellMemberTotalView.BorderColor", .OLAPExport.Options.CellMemberTotalView.BorderColor.ToArgb.ToString())
         WriteGridSettings("CellMemberTotalView.Font", FontToString(.OLAPExport.Options.CellMemberTotalView.Font))
         WriteGridSettings("CellMemberTotalView.ForeColor", .OLAPExport.Options.CellMemberTotalView.ForeColor.ToArgb.ToString())


         ' CellMemberView is the last of the six grid views. If a view is added here, the chart
         ' section needs a matching block for both controls to keep the same key set.
         WriteGridSettings("CellMemberView.AlignLine", CInt(.OLAPExport.Options.CellMemberView.AlignLine))
         WriteGridSettings("CellMemberView.AlignText", CInt(.OLAPExport.Options.CellMemberView.AlignText))
         WriteGridSettings("CellMemberView.Background", .OLAPExport.Options.CellMemberView.Background.ToArgb.ToString())
         WriteGridSettings("CellMemberView.BorderColor", .OLAPExport.Options.CellMemberView.BorderColor.ToArgb.ToString())
         WriteGridSettings("CellMemberView.Font", FontToString(.OLAPExport.Options.CellMemberView.Font))
         WriteGridSettings("CellMemberView.ForeColor", .OLAPExport.Options.CellMemberView.ForeColor.ToArgb.ToString())
      End With

      ' The chart block reads TolapChart1.OLAPExport, which has the same option structure, and
      ' passes the same key names to WriteChartSettings. Grid values and chart values are kept
      ' apart only by which writer receives them.
      With TolapChart1
         WriteChartSettings("Skin", CInt(.OLAPExport.Skin))
         WriteChartSettings("Author", .OLAPExport.Options.Author)
         WriteChartSettings("Title", .OLAPExport.Options.Title)
         WriteChartSettings("PageOrientation", CInt(.OLAPExport.Options.PageOrientation))
         WriteChartSettings("PageBreakeMode", CInt(.OLAPExport.Options.PageBreakeMode))
         WriteChartSettings("PrintColCaptions", .OLAPExport.Options.PrintColCaptions)
         WriteChartSettings("PrintRowCaptions", .OLAPExport.Options.PrintRowCaptions)
         WriteChartSettings("Unit", CInt(.OLAPExport.Options.Unit))

         WriteChartSettings("CellCaptionView.AlignLine", CInt(.OLAPExport.Options.CellCaptionView.AlignLine))
         WriteChartSettings("CellCaptionView.AlignText", CInt(.OLAPExport.Options.CellCaptionView.AlignText))
         WriteChartSettings("CellCaptionView.Background", .OLAPExport.Options.CellCaptionView.Background.ToArgb.ToString())
         WriteChartSettings("CellCaptionView.BorderColor", .OLAPExport.Options.CellCaptionView.BorderColor.ToArgb.ToString())
         ' This is the same lowercase "font" key as in the grid block, which keeps the chart key
         ' list identical to the grid list.
         WriteChartSettings("CellCaptionView.font", FontToString(.OLAPExport.Options.CellCaptionView.Font))
         WriteChartSettings("CellCaptionView.ForeColor", .OLAPExport.Options.CellCaptionView.ForeColor.ToArgb.ToString())

         WriteChartSettings("CellDataTotalView.AlignLine", CInt(.OLAPExport.Options.CellDataTotalView.AlignLine))
         WriteChartSettings("CellDataTotalView.AlignText", CInt(.OLAPExport.Options.CellDataTotalView.AlignText))
         WriteChartSettings("CellDataTotalView.Background", .OLAPExport.Options.CellDataTotalView.Background.ToArgb.ToString())
         WriteChartSettings("CellDataTotalView.BorderColor", .OLAPExport.Options.CellDataTotalView.BorderColor.ToArgb.ToString())
         WriteChartSettings("CellDataTotalView.Font", FontToString(.OLAPExport.Options.CellDataTotalView.Font))
         WriteChartSettings("CellDataTotalView.ForeColor", .OLAPExport.Options.CellDataTotalView.ForeColor.ToArgb.ToString())


         WriteChartSettings("CellDataView.AlignLine", CInt(.OLAPExport.Options.CellDataView.AlignLine))
         WriteChartSettings("CellDataView.AlignText", CInt(.OLAPExport.Options.CellDataView.AlignText))
         WriteChartSettings("CellDataView.Background", .OLAPExport.Options.CellDataView.Background.ToArgb.ToString())
         WriteChartSettings("CellDataView.BorderColor", .OLAPExport.Options.CellDataView.BorderColor.ToArgb.ToString())
         WriteChartSettings("CellDataView.Font", FontToString(.OLAPExport.Options.CellDataView.Font))
         WriteChartSettings("CellDataView.ForeColor", .OLAPExport.Options.CellDataView.ForeColor.ToArgb.ToString())


         WriteChartSettings("CellGroupView.AlignLine", CInt(.OLAPExport.Options.CellGroupView.AlignLine))
         WriteChartSettings("CellGroupView.AlignText", CInt(.OLAPExport.Options.CellGroupView.AlignText))
         WriteChartSettings("CellGroupView.Background", .OLAPExport.Options.CellGroupView.Background.ToArgb.ToString())
         WriteChartSettings("CellGroupView.BorderColor", .OLAPExport.Options.CellGroupView.BorderColor.ToArgb.ToString())
         WriteChartSettings("CellGroupView.Font", FontToString(.OLAPExport.Options.CellGroupView.Font))
         WriteChartSettings("CellGroupView.ForeColor", .OLAPExport.Options.CellGroupView.ForeColor.ToArgb.ToString())

         WriteChartSettings("CellMemberTotalView.AlignLine", CInt(.OLAPExport.Options.CellMemberTotalView.AlignLine))
         WriteChartSettings("CellMemberTotalView.AlignText", CInt(.OLAPExport.Options.CellMemberTotalView.AlignText))
         WriteChartSettings("CellMemberTotalView.Background", .OLAPExport.Options.CellMemberTotalView.Background.ToArgb.ToString())
         WriteChartSettings("CellMemberTotalView.BorderColor", .OLAPExport.Options.CellMemberTotalView.BorderColor.ToArgb.ToString())
         WriteChartSettings("CellMemberTotalView.Font", FontToString(.OLAPExport.Options.CellMemberTotalView.Font))
         WriteChartSettings("CellMemberTotalView.ForeColor", .OLAPExport.Options.CellMemberTotalView.ForeColor.ToArgb.ToString())


         WriteChartSettings("CellMemberView.AlignLine", CInt(.OLAPExport.Options.CellMemberView.AlignLine))
         WriteChartSettings("CellMemberView.AlignText", CInt(.OLAPExport.Options.CellMemberView.AlignText))
         WriteChartSettings("CellMemberView.Background", .OLAPExport.Options.CellMemberView.Background.ToArgb.ToString())
         WriteChartSettings("CellMemberView.BorderColor", .OLAPExport.Options.CellMemberView.BorderColor.ToArgb.ToString())
         WriteChartSettings("CellMemberView.Font", FontToString(.OLAPExport.Options.CellMemberView.Font))
         WriteChartSettings("CellMemberView.ForeColor", .OLAPExport.Options.CellMemberView.ForeColor.ToArgb.ToString())
      End With

      ' Clearing Err drops any error left by a skipped statement, so code that checks Err after
      ' this call sees no failure from here.
      Err.Clear()
   End Sub


#End Region

End Class
