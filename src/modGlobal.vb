Imports System.IO

Module modGlobal

    ''' <summary>
    ''' A folder of the program under the user's application data, made when missing, ending with
    ''' a separator.
    ''' </summary>
    Private Function GetProgramFolder(ByVal strName As String) As String
        Dim strFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PeldeNor", "TeamTimeSheetOLAP", strName)
        Directory.CreateDirectory(strFolder)
        Return strFolder & Path.DirectorySeparatorChar
    End Function

    ''' <summary>Where the report views are saved by name.</summary>
    Public Function GetViewsFolder() As String
        Return GetProgramFolder("Views")
    End Function

    ''' <summary>Where the grid's and chart's UI settings files are kept.</summary>
    Public Function GetSettingsFolder() As String
        Return GetProgramFolder("Settings")
    End Function

End Module
