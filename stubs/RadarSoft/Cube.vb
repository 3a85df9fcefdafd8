' Stand-in for the RadarSoft OLAP components (no registry serves them): the cube, its measures,
' dimensions and hierarchies, and offline cube files. Written from TeamTimeSheetOLAP's calls alone.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports RadarSoft.Common

Namespace RadarSoft.WinForms

    Public Class TCubeMeasure
        Public DisplayName As String
        Public Column As String
        Public DefaultFormat As String = ""
        Public AggregateFunction As TFunction = TFunction.Sum
        ''' <summary>The column type of a calculated measure; Nothing for a column of the data.</summary>
        Public CalculatedType As Type

        ''' <summary>The measure's function over the column's non-null values, formatted; "" for none.</summary>
        Friend Function Aggregate(ByVal rows As List(Of DataRow)) As String
            Dim values As New List(Of Object)
            For Each r As DataRow In rows
                If Not IsDBNull(r(Column)) Then values.Add(r(Column))
            Next
            If values.Count = 0 Then Return ""
            Dim result As Double
            Select Case AggregateFunction
                Case TFunction.Count
                    result = values.Count
                Case TFunction.tfCOUNT_DISTINCT
                    result = New HashSet(Of Object)(values).Count
                Case Else
                    Dim numbers As List(Of Double) = values.ConvertAll(Function(v) Convert.ToDouble(v))
                    Select Case AggregateFunction
                        Case TFunction.Avg : result = numbers.Average()
                        Case TFunction.Max : result = numbers.Max()
                        Case TFunction.Min : result = numbers.Min()
                        Case Else : result = numbers.Sum()
                    End Select
            End Select
            Return result.ToString(If(DefaultFormat = "", "#,##0.##", DefaultFormat))
        End Function
    End Class

    Public Class TCubeHierarchy
        Public DisplayName As String
        Public Column As String
        Public NameColumn As String = ""
        Public BIType As TBIMembersType? = Nothing
        ''' <summary>The levels of a composite hierarchy, whose members are those of the first.</summary>
        Public Levels As New List(Of TCubeHierarchy)

        ''' <summary>The member of a data row: {sort key, caption}.</summary>
        Friend Function MemberOf(ByVal row As DataRow) As String()
            If Levels.Count > 0 Then Return Levels(0).MemberOf(row)
            Dim value As Object = row(Column)
            If IsDBNull(value) Then Return New String() {"", "(blank)"}
            If BIType.HasValue Then
                Dim d As Date = Convert.ToDateTime(value)
                Select Case BIType.Value
                    Case TBIMembersType.Years : Return {CStr(d.Year), CStr(d.Year)}
                    Case TBIMembersType.Quarters : Return {CStr((d.Month + 2) \ 3), "Qtr " & (d.Month + 2) \ 3}
                    Case TBIMembersType.Months : Return {CStr(d.Month), CStr(d.Month)}
                    Case TBIMembersType.MonthNames : Return {CStr(d.Month), d.ToString("MMMM")}
                    Case TBIMembersType.WeekDays : Return {CStr(d.DayOfWeek), d.DayOfWeek.ToString()}
                    Case TBIMembersType.Days : Return {CStr(d.Day), CStr(d.Day)}
                    Case TBIMembersType.YearDays : Return {CStr(d.DayOfYear), CStr(d.DayOfYear)}
                    Case TBIMembersType.Weeks
                        Dim w As Integer = CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday)
                        Return {CStr(w), CStr(w)}
                    Case Else : Return {CStr(d.Hour), CStr(d.Hour)}
                End Select
            End If
            Dim caption As String = CStr(If(NameColumn <> "", row(NameColumn), value).ToString())
            Return {caption, caption}
        End Function
    End Class

    Public Class TCubeDimension
        Public DisplayName As String
        Public Hierarchies As New List(Of TCubeHierarchy)
    End Class

End Namespace

Namespace RadarSoft.WinForms.Desktop

    Public Class TCalculateFieldArgs
        Inherits EventArgs
        ''' <summary>The data row being calculated: read its columns, write the calculated ones.</summary>
        Public ReadOnly Row As DataRow

        Public Sub New(ByVal row As DataRow)
            Me.Row = row
        End Sub
    End Class

    Public Class TOLAPCube
        Inherits System.ComponentModel.Component

        Public ReadOnly Measures As New List(Of TCubeMeasure)
        Public ReadOnly Dimensions As New List(Of TCubeDimension)
        Public DataSource As Object
        Private blnActive As Boolean

        Public Event OnCalculateField(ByVal Sender As Object, ByVal e As TCalculateFieldArgs)
        ''' <summary>Raised when the cube turns active or inactive, so the views rebuild.</summary>
        Friend Event ActiveChanged As EventHandler

        Friend ReadOnly Property Table As DataTable
            Get
                Return TryCast(DataSource, DataTable)
            End Get
        End Property

        ''' <summary>Turning active adds the calculated columns and fills them row by row.</summary>
        Public Property Active As Boolean
            Get
                Return blnActive
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Not blnActive AndAlso Table IsNot Nothing Then
                    Dim calculated As List(Of TCubeMeasure) = Measures.FindAll(Function(m) m.CalculatedType IsNot Nothing)
                    For Each m As TCubeMeasure In calculated
                        If Not Table.Columns.Contains(m.Column) Then Table.Columns.Add(m.Column, m.CalculatedType)
                    Next
                    If calculated.Count > 0 Then
                        For Each r As DataRow In Table.Rows
                            RaiseEvent OnCalculateField(Me, New TCalculateFieldArgs(r))
                        Next
                    End If
                End If
                blnActive = value
                RaiseEvent ActiveChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Function AddMeasure(ByVal table As DataTable, ByVal column As String, ByVal caption As String) As TCubeMeasure
            Dim m As New TCubeMeasure With {.DisplayName = caption, .Column = column}
            Measures.Add(m)
            Return m
        End Function

        Public Function AddCalculatedMeasure(ByVal table As DataTable, ByVal type As Type, ByVal caption As String) As TCubeMeasure
            Dim m As TCubeMeasure = AddMeasure(table, caption, caption)
            m.CalculatedType = type
            Return m
        End Function

        Public Function AddDimension(ByVal name As String) As TCubeDimension
            Dim d As TCubeDimension = Dimensions.Find(Function(x) x.DisplayName = name)
            If d Is Nothing Then
                d = New TCubeDimension With {.DisplayName = name}
                Dimensions.Add(d)
            End If
            Return d
        End Function

        Private Function AddTo(ByVal dimension As String, ByVal h As TCubeHierarchy) As TCubeHierarchy
            AddDimension(dimension).Hierarchies.Add(h)
            Return h
        End Function

        Public Function AddHierarchy(ByVal dimension As String, ByVal table As DataTable, ByVal column As String, ByVal nameColumn As String, ByVal caption As String) As TCubeHierarchy
            Return AddTo(dimension, New TCubeHierarchy With {.DisplayName = caption, .Column = column, .NameColumn = nameColumn})
        End Function

        Public Function AddBIHierarchy(ByVal dimension As String, ByVal table As DataTable, ByVal caption As String, ByVal column As String, ByVal type As TBIMembersType) As TCubeHierarchy
            Return AddTo(dimension, New TCubeHierarchy With {.DisplayName = caption, .Column = column, .BIType = type})
        End Function

        Public Function MakeUpCompositeHierarchy(ByVal dimension As String, ByVal caption As String, ByVal levels As TCubeHierarchy()) As TCubeHierarchy
            Dim h As New TCubeHierarchy With {.DisplayName = caption}
            h.Levels.AddRange(levels)
            Return AddTo(dimension, h)
        End Function

        Public Function MakeUpCompositeHierarchy(ByVal dimension As String, ByVal caption As String, ByVal levelCaptions As String()) As TCubeHierarchy
            Dim all As List(Of TCubeHierarchy) = AddDimension(dimension).Hierarchies
            Return MakeUpCompositeHierarchy(dimension, caption, Array.ConvertAll(levelCaptions, Function(c) all.Find(Function(h) h.DisplayName = c)))
        End Function

        Public Sub SaveCompressed(ByVal fileName As String)
            Using f As FileStream = File.Create(fileName), z As New GZipStream(f, CompressionMode.Compress)
                ToDataSet().WriteXml(z, XmlWriteMode.WriteSchema)
            End Using
        End Sub

        Public Sub SaveUncompressed(ByVal fileName As String)
            ToDataSet().WriteXml(fileName, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>Reads a file of SaveCompressed or SaveUncompressed back into this cube.</summary>
        Public Sub Load(ByVal fileName As String)
            Dim ds As New DataSet
            Using f As FileStream = File.OpenRead(fileName)
                Dim compressed As Boolean = f.ReadByte() = &H1F AndAlso f.ReadByte() = &H8B
                f.Position = 0
                ds.ReadXml(If(compressed, New GZipStream(f, CompressionMode.Decompress), CType(f, Stream)), XmlReadMode.ReadSchema)
            End Using
            Active = False
            Measures.Clear()
            Dimensions.Clear()
            For Each r As DataRow In ds.Tables("Measures").Rows
                Dim m As TCubeMeasure = AddMeasure(Nothing, CStr(r("Column")), CStr(r("Caption")))
                m.DefaultFormat = CStr(r("Format"))
                m.AggregateFunction = CType(r("Function"), TFunction)
                If CStr(r("Type")) <> "" Then m.CalculatedType = Type.GetType(CStr(r("Type")))
            Next
            For Each r As DataRow In ds.Tables("Hierarchies").Rows
                Dim h As New TCubeHierarchy With {.DisplayName = CStr(r("Caption")), .Column = CStr(r("Column")), .NameColumn = CStr(r("NameColumn"))}
                If CInt(r("BIType")) >= 0 Then h.BIType = CType(r("BIType"), TBIMembersType)
                Dim levels As String = CStr(r("Levels"))
                If levels <> "" Then
                    MakeUpCompositeHierarchy(CStr(r("Dimension")), h.DisplayName, levels.Split(ControlChars.Tab))
                Else
                    AddTo(CStr(r("Dimension")), h)
                End If
            Next
            DataSource = ds.Tables("Data")
        End Sub

        Private Function ToDataSet() As DataSet
            Dim ds As New DataSet("OfflineCube")
            Dim data As DataTable = Table.Copy()
            data.TableName = "Data"
            ds.Tables.Add(data)
            Dim measureTable As DataTable = ds.Tables.Add("Measures")
            For Each c As String In {"Caption", "Column", "Format", "Function", "Type"}
                measureTable.Columns.Add(c)
            Next
            For Each m As TCubeMeasure In Measures
                measureTable.Rows.Add(m.DisplayName, m.Column, m.DefaultFormat, CInt(m.AggregateFunction), If(m.CalculatedType Is Nothing, "", m.CalculatedType.FullName))
            Next
            Dim hierarchyTable As DataTable = ds.Tables.Add("Hierarchies")
            For Each c As String In {"Dimension", "Caption", "Column", "NameColumn", "BIType", "Levels"}
                hierarchyTable.Columns.Add(c)
            Next
            For Each d As TCubeDimension In Dimensions
                For Each h As TCubeHierarchy In d.Hierarchies
                    hierarchyTable.Rows.Add(d.DisplayName, h.DisplayName, If(h.Column, ""), h.NameColumn,
                        If(h.BIType.HasValue, CInt(h.BIType.Value), -1), String.Join(ControlChars.Tab, h.Levels.ConvertAll(Function(l) l.DisplayName)))
                Next
            Next
            Return ds
        End Function
    End Class

End Namespace
