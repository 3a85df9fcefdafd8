' Stand-in for the RadarSoft OLAP components (no registry serves them): the enumerations of
' RadarSoft.Common that TeamTimeSheetOLAP uses. Written from the program's calls alone.
Namespace RadarSoft.Common

    Public Enum TLayoutArea
        Row
        Column
        larRows = Row
        larColumns = Column
    End Enum

    ''' <summary>None while a hierarchy is on no axis; Pivoted while it is on one.</summary>
    Public Enum THierarchyState
        None
        Initialized
        Filtered
        Pivoted
    End Enum

    Public Enum TFunction
        Count
        Sum
        Avg
        Max
        Min
        tfCOUNT_DISTINCT
        tfSUM = Sum
        tfAVG = Avg
        tfMAX = Max
        tfMIN = Min
    End Enum

    Public Enum TBIMembersType
        Years
        Quarters
        Months
        WeekDays
        Days
        YearDays
        Weeks
        MonthNames
        Hours
    End Enum

End Namespace
