' Stand-in for the RadarSoft OLAP components (no registry serves them): what the grid and the chart
' share: the cube's dimensions, hierarchies and measures as the view sees them, the axes, pivoting,
' the toolbox with the cube's structure, its dock layout file and the export settings. Written from
' TeamTimeSheetOLAP's calls alone.
Imports System.Xml
Imports RadarSoft.Common
Imports RadarSoft.WinForms.Desktop

Namespace RadarSoft.WinForms

    Public Class THierarchy
        Public ReadOnly DisplayName As String
        Friend ReadOnly CubeHierarchy As TCubeHierarchy
        Private ReadOnly objGrid As TOLAPControl

        Friend Sub New(ByVal grid As TOLAPControl, ByVal h As TCubeHierarchy)
            objGrid = grid
            CubeHierarchy = h
            DisplayName = h.DisplayName
        End Sub

        Public ReadOnly Property State As THierarchyState
            Get
                With objGrid.AxesLayout
                    Return If(.RowAxis.Contains(Me) OrElse .ColumnAxis.Contains(Me), THierarchyState.Pivoted, THierarchyState.None)
                End With
            End Get
        End Property
    End Class

    Public Class TDimension
        Public DisplayName As String
        Public ReadOnly Hierarchies As New List(Of THierarchy)
        Public Grid As TOLAPControl
    End Class

    Public Class TDimensions
        Inherits List(Of TDimension)

        Public Function FindHierarchyByDisplayName(ByVal name As String) As THierarchy
            For Each d As TDimension In Me
                Dim h As THierarchy = d.Hierarchies.Find(Function(x) x.DisplayName = name)
                If h IsNot Nothing Then Return h
            Next
            Return Nothing
        End Function
    End Class

    Public Class TMeasure
        Public ReadOnly DisplayName As String
        Public ReadOnly Grid As TOLAPControl
        Friend ReadOnly CubeMeasure As TCubeMeasure
        Private blnVisible As Boolean

        Friend Sub New(ByVal grid As TOLAPControl, ByVal m As TCubeMeasure)
            Me.Grid = grid
            CubeMeasure = m
            DisplayName = m.DisplayName
        End Sub

        Public Property Visible As Boolean
            Get
                Return blnVisible
            End Get
            Set(ByVal value As Boolean)
                blnVisible = value
                Grid.UpdateView()
            End Set
        End Property

        ''' <summary>True while the measure is shown.</summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                Return blnVisible
            End Get
        End Property
    End Class

    Public Class TMeasures
        Inherits List(Of TMeasure)

        Public Function FindByDisplayName(ByVal name As String) As TMeasure
            Return Find(Function(m) m.DisplayName = name)
        End Function
    End Class

    Public Class TAxesLayout
        Public ReadOnly ColumnAxis As New List(Of THierarchy)
        Public ReadOnly RowAxis As New List(Of THierarchy)
        Public MeasurePosition As Integer
    End Class

    Public Class TCellView
        Public AlignLine As StringAlignment = StringAlignment.Center
        Public AlignText As StringAlignment = StringAlignment.Near
        Public Background As Color = Color.White
        Public BorderColor As Color = Color.Gray
        Public Font As Font = Control.DefaultFont
        Public ForeColor As Color = Color.Black
    End Class

    Public Class TExportOptions
        Public Author As String = ""
        Public Title As String = ""
        Public PageOrientation As Integer
        Public PageBreakeMode As Integer
        Public PrintColCaptions As Boolean = True
        Public PrintRowCaptions As Boolean = True
        Public Unit As GraphicsUnit = GraphicsUnit.Millimeter
        Public CellCaptionView As New TCellView
        Public CellDataTotalView As New TCellView
        Public CellDataView As New TCellView
        Public CellGroupView As New TCellView
        Public CellMemberTotalView As New TCellView
        Public CellMemberView As New TCellView
    End Class

    Public Class TOLAPExport
        Public Skin As Integer
        Public Options As New TExportOptions
    End Class

    ''' <summary>The base of TOLAPGrid and TOLAPChart.</summary>
    Public MustInherit Class TOLAPControl
        Inherits UserControl

        Public ReadOnly Dimensions As New TDimensions
        Public ReadOnly Measures As New TMeasures
        Public ReadOnly AxesLayout As New TAxesLayout
        Public ReadOnly OLAPExport As New TOLAPExport
        Public ReadOnly CubeStructureTree As New TreeView With {.Dock = DockStyle.Fill}
        Private ReadOnly pnlToolbox As New Panel With {.Dock = DockStyle.Left, .Width = 200, .Visible = False}
        Private WithEvents objCube As TOLAPCube
        Private intUpdating As Integer
        ''' <summary>The shown numbers: a column per row-axis hierarchy, then one per column member and measure.</summary>
        Friend Cells As New DataTable

        Protected Sub New()
            pnlToolbox.Controls.Add(CubeStructureTree)
            Controls.Add(pnlToolbox)
        End Sub

        Public Property Cube As TOLAPCube
            Get
                Return objCube
            End Get
            Set(ByVal value As TOLAPCube)
                objCube = value
                Rebuild()
            End Set
        End Property

        Public Property ShowToolbox As Boolean
            Get
                Return pnlToolbox.Visible
            End Get
            Set(ByVal value As Boolean)
                pnlToolbox.Visible = value
            End Set
        End Property

        Private Sub objCube_ActiveChanged(ByVal sender As Object, ByVal e As EventArgs) Handles objCube.ActiveChanged
            Rebuild()
        End Sub

        ''' <summary>Takes the structure of the active cube, with every axis empty and no measure shown.</summary>
        Private Sub Rebuild()
            Dimensions.Clear()
            Measures.Clear()
            AxesLayout.RowAxis.Clear()
            AxesLayout.ColumnAxis.Clear()
            CubeStructureTree.Nodes.Clear()
            If objCube IsNot Nothing AndAlso objCube.Active Then
                For Each cd As TCubeDimension In objCube.Dimensions
                    Dim d As New TDimension With {.DisplayName = cd.DisplayName, .Grid = Me}
                    Dim node As TreeNode = CubeStructureTree.Nodes.Add(d.DisplayName)
                    For Each ch As TCubeHierarchy In cd.Hierarchies
                        d.Hierarchies.Add(New THierarchy(Me, ch))
                        node.Nodes.Add(ch.DisplayName)
                    Next
                    Dimensions.Add(d)
                Next
                Dim measureNode As TreeNode = CubeStructureTree.Nodes.Add("Measures")
                For Each cm As TCubeMeasure In objCube.Measures
                    Measures.Add(New TMeasure(Me, cm))
                    measureNode.Nodes.Add(cm.DisplayName)
                Next
            End If
            UpdateView()
        End Sub

        Public Sub BeginUpdate()
            intUpdating += 1
        End Sub

        Public Sub EndUpdate()
            intUpdating = Math.Max(0, intUpdating - 1)
            UpdateView()
        End Sub

        Public Overrides Sub Refresh()
            UpdateView()
            MyBase.Refresh()
        End Sub

        Private Function Axis(ByVal area As TLayoutArea) As List(Of THierarchy)
            Return If(area = TLayoutArea.Row, AxesLayout.RowAxis, AxesLayout.ColumnAxis)
        End Function

        ''' <summary>Puts the hierarchy at the index of the area's axis, taking it off any axis first.</summary>
        Public Sub Pivoting(ByVal hierarchy As THierarchy, ByVal area As TLayoutArea, ByVal index As Short)
            AxesLayout.RowAxis.Remove(hierarchy)
            AxesLayout.ColumnAxis.Remove(hierarchy)
            Dim list As List(Of THierarchy) = Axis(area)
            list.Insert(Math.Max(0, Math.Min(CInt(index), list.Count)), hierarchy)
            UpdateView()
        End Sub

        Public Sub Pivoting(ByVal measure As TMeasure, ByVal area As TLayoutArea)
            measure.Visible = True
        End Sub

        Public Sub PivotingFirst(ByVal hierarchy As THierarchy, ByVal area As TLayoutArea)
            Pivoting(hierarchy, area, 0)
        End Sub

        Public Sub PivotingLast(ByVal hierarchy As THierarchy, ByVal area As TLayoutArea)
            Pivoting(hierarchy, area, Short.MaxValue)
        End Sub

        Public Sub PivotingOut(ByVal hierarchy As THierarchy, ByVal area As TLayoutArea)
            If Axis(area).Remove(hierarchy) Then UpdateView()
        End Sub

        Public Sub PivotingOut(ByVal measure As TMeasure, ByVal area As TLayoutArea)
            measure.Visible = False
        End Sub

        ''' <summary>Aggregates the shown measures for every row and column member pair in the data.</summary>
        Friend Sub UpdateView()
            If intUpdating > 0 Then Exit Sub
            Dim result As New DataTable
            Dim shown As List(Of TMeasure) = Measures.FindAll(Function(m) m.Visible)
            If objCube IsNot Nothing AndAlso objCube.Active AndAlso objCube.Table IsNot Nothing AndAlso shown.Count > 0 Then
                Dim rowTuples As New SortedDictionary(Of String, String())(StringComparer.Ordinal)
                Dim colTuples As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
                Dim groups As New Dictionary(Of String, List(Of DataRow))
                For Each r As DataRow In objCube.Table.Rows
                    Dim rowKey As String = TupleOf(AxesLayout.RowAxis, r, rowTuples)
                    Dim colKey As String = TupleOf(AxesLayout.ColumnAxis, r, Nothing)
                    If Not colTuples.ContainsKey(colKey) Then colTuples.Add(colKey, String.Join(" / ", Array.ConvertAll(colKey.Split(ControlChars.Tab), Function(k) k.Substring(k.IndexOf(ChrW(1)) + 1))))
                    If Not groups.ContainsKey(rowKey & vbLf & colKey) Then groups.Add(rowKey & vbLf & colKey, New List(Of DataRow))
                    groups(rowKey & vbLf & colKey).Add(r)
                Next
                For Each h As THierarchy In AxesLayout.RowAxis
                    result.Columns.Add(h.DisplayName)
                Next
                For Each caption As String In colTuples.Values
                    For Each m As TMeasure In shown
                        result.Columns.Add(If(caption = "", m.DisplayName, caption & " | " & m.DisplayName))
                    Next
                Next
                For Each rowTuple As KeyValuePair(Of String, String()) In rowTuples
                    Dim values As New List(Of Object)(rowTuple.Value)
                    For Each colKey As String In colTuples.Keys
                        Dim rows As List(Of DataRow) = Nothing
                        groups.TryGetValue(rowTuple.Key & vbLf & colKey, rows)
                        For Each m As TMeasure In shown
                            values.Add(If(rows Is Nothing, "", m.CubeMeasure.Aggregate(rows)))
                        Next
                    Next
                    result.Rows.Add(values.ToArray())
                Next
            End If
            Cells = result
            ShowCells()
        End Sub

        ''' <summary>The key of a row's members on an axis; numeric sort keys are padded to sort as numbers.</summary>
        Private Function TupleOf(ByVal axis As List(Of THierarchy), ByVal r As DataRow, ByVal captions As SortedDictionary(Of String, String())) As String
            Dim members As List(Of String()) = axis.ConvertAll(Function(h) h.CubeHierarchy.MemberOf(r))
            Dim key As String = String.Join(ControlChars.Tab, members.ConvertAll(Function(m) If(IsNumeric(m(0)), m(0).PadLeft(12), m(0)) & ChrW(1) & m(1)))
            If captions IsNot Nothing AndAlso Not captions.ContainsKey(key) Then captions.Add(key, members.ConvertAll(Function(m) m(1)).ToArray())
            Return key
        End Function

        ''' <summary>Shows Cells.</summary>
        Protected MustOverride Sub ShowCells()

        ''' <summary>Writes the toolbox's dock layout.</summary>
        Public Sub SaveAsXml(ByVal fileName As String)
            Dim doc As New XmlDocument
            Dim toolbox As XmlElement = CType(doc.AppendChild(doc.CreateElement("Layout")).AppendChild(doc.CreateElement("Toolbox")), XmlElement)
            toolbox.SetAttribute("Dock", pnlToolbox.Dock.ToString())
            toolbox.SetAttribute("Width", CStr(pnlToolbox.Width))
            doc.Save(fileName)
        End Sub

        ''' <summary>Reads back a layout written by SaveAsXml.</summary>
        Public Sub LoadDockFrom(ByVal fileName As String)
            Dim doc As New XmlDocument
            doc.Load(fileName)
            Dim toolbox As XmlElement = CType(doc.SelectSingleNode("/Layout/Toolbox"), XmlElement)
            pnlToolbox.Dock = CType([Enum].Parse(GetType(DockStyle), toolbox.GetAttribute("Dock")), DockStyle)
            pnlToolbox.Width = CInt(toolbox.GetAttribute("Width"))
        End Sub
    End Class

End Namespace
