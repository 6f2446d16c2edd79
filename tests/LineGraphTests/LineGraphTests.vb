''' <summary>
''' The control as the sample sites use it, with the licence stand-in, which always refuses.
''' </summary>
Public Class LineGraphTests
    ''' <summary>
    ''' Wraps the arguments in an ArrayList, the type AddPointSet takes in every test; boxed
    ''' Integers, Dates and Strings go in as they are, so the graph decides how to read each value.
    ''' </summary>
    Private Shared Function Numbers(ByVal ParamArray Values() As Object) As ArrayList
        Return New ArrayList(Values)
    End Function

    ''' <summary>
    ''' Reads XMLFile1.xml from the test's base directory, so the file must be copied beside the
    ''' test assembly; each call returns a new DataSet, so a test can bind, clone or swap sources
    ''' without sharing rows.
    ''' </summary>
    Private Shared Function SampleData() As DataSet
        Dim Data As New DataSet
        Data.ReadXml(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLFile1.xml"))
        Return Data
    End Function

    ''' <summary>
    ''' DataSource, DataMember and both field names are set before DataBind, the call that adds a
    ''' set, here of column Y in the Position table against the chosen X column.
    ''' </summary>
    Private Shared Function Bind(ByVal Data As DataSet, ByVal FieldX As String) As LineGraph
        Dim Graph As New LineGraph
        Graph.DataSource = Data
        Graph.DataMember = "Position"
        Graph.DataFieldX = FieldX
        Graph.DataFieldY = "Y"
        Graph.DataBind()
        Return Graph
    End Function

    <Fact>
    Public Sub AddPointSet_FromNumbers_AddsSortedSetAndSizesBounds()
        Dim Graph As New LineGraph
        ' Each X stays paired with its Y while the points are sorted by X: (3,10), (1,30), (2,20)
        ' become X 1, 2, 3 with Y 30, 20, 10. The auto-sized bounds take the extremes, 1 to 3 and
        ' 10 to 30, and the first set gets red line and points with square markers.
        Graph.AddPointSet(Numbers(3, 1, 2), Numbers(10, 30, 20))

        Assert.Equal(1, Graph.NumSets)
        Assert.False(Graph.UsesDateXAxis)
        Assert.Equal(1.0, Convert.ToDouble(Graph.LowerXBound))
        Assert.Equal(3.0, Convert.ToDouble(Graph.HigherXBound))
        Assert.Equal(10.0, Graph.LowerYBound)
        Assert.Equal(30.0, Graph.HigherYBound)
        Assert.Equal(Color.Red, Graph.Sets(0).LineColor)
        Assert.Equal(Color.Red, Graph.Sets(0).PointColor)
        Assert.Equal(LineGraph.PointStyles.Square, Graph.Sets(0).PointStyle)
        Assert.Equal(New Single() {1, 2, 3}, Array.ConvertAll(Graph.Sets(0).Points, Function(P) P.Value.X))
        Assert.Equal(New Single() {30, 20, 10}, Array.ConvertAll(Graph.Sets(0).Points, Function(P) P.Value.Y))
    End Sub

    <Fact>
    Public Sub AddPointSet_FromDates_UsesDateAxisAndDateBounds()
        Dim Graph As New LineGraph
        ' Dates given out of order switch the X axis to dates. The bounds come back as Dates boxed
        ' in Object, hence the CObj comparisons.
        Graph.AddPointSet(Numbers(#5/1/2003#, #1/1/2001#), Numbers(1, 2))

        Assert.True(Graph.UsesDateXAxis)
        Assert.Equal(CObj(#1/1/2001#), Graph.LowerXBound)
        Assert.Equal(CObj(#5/1/2003#), Graph.HigherXBound)

        ' Strings are skipped on a date axis, so this set gets no points
        Graph.AddPointSet(Numbers("2002-01-01"), Numbers(3))
        ' The second set is counted although its only X value, a string, was skipped, and it
        ' leaves the higher X bound where the first set put it.
        Assert.Equal(2, Graph.NumSets)
        Assert.Null(Graph.Sets(1).Points)
        Assert.Equal(CObj(#5/1/2003#), Graph.HigherXBound)
    End Sub

    <Fact>
    Public Sub AddPointSet_ColourAndStyleOverloads_SetTheNewSet()
        Dim Graph As New LineGraph
        ' One colour with a style colours both line and points, and two colours with a style set
        ' them apart. With no style given, the third set ends with Pyramid markers and the fourth
        ' takes its two colours.
        Graph.AddPointSet(Numbers(1, 2), Numbers(1, 2), Color.Lime, LineGraph.PointStyles.Plus)
        Graph.AddPointSet(Numbers(1, 2), Numbers(1, 2), Color.Navy, Color.Gold, LineGraph.PointStyles.Circle)
        Graph.AddPointSet(Numbers(1, 2), Numbers(1, 2), Color.Pink)
        Graph.AddPointSet(Numbers(1, 2), Numbers(1, 2), Color.Olive, Color.Tan)

        Assert.Equal(4, Graph.NumSets)
        Assert.Equal({Color.Lime, Color.Lime}, {Graph.Sets(0).LineColor, Graph.Sets(0).PointColor})
        Assert.Equal(LineGraph.PointStyles.Plus, Graph.Sets(0).PointStyle)
        Assert.Equal({Color.Navy, Color.Gold}, {Graph.Sets(1).LineColor, Graph.Sets(1).PointColor})
        Assert.Equal(LineGraph.PointStyles.Circle, Graph.Sets(1).PointStyle)
        Assert.Equal({Color.Pink, Color.Pink}, {Graph.Sets(2).LineColor, Graph.Sets(2).PointColor})
        Assert.Equal(LineGraph.PointStyles.Pyramid, Graph.Sets(2).PointStyle)
        Assert.Equal({Color.Olive, Color.Tan}, {Graph.Sets(3).LineColor, Graph.Sets(3).PointColor})
    End Sub

    <Fact>
    Public Sub DataBind_SampleXml_AddsOneSetFromNumbersOrDateText()
        ' Bound on its numeric X column, the sample file gives 12 points with X from 1 to 12 and Y
        ' from 12 to 80.
        Dim Graph As LineGraph = Bind(SampleData(), "X")
        Assert.Equal(1, Graph.NumSets)
        Assert.False(Graph.UsesDateXAxis)
        Assert.Equal(12, Graph.Sets(0).Points.Length)
        Assert.Equal({1.0, 12.0}, {Convert.ToDouble(Graph.LowerXBound), Convert.ToDouble(Graph.HigherXBound)})
        Assert.Equal({12.0, 80.0}, {Graph.LowerYBound, Graph.HigherYBound})

        ' The Date column holds text, yet the bind reads it as dates and spans the earliest to the
        ' latest value in the file.
        Graph = Bind(SampleData(), "Date")
        Assert.Equal(1, Graph.NumSets)
        Assert.True(Graph.UsesDateXAxis)
        Assert.Equal(CObj(#2/15/2000#), Graph.LowerXBound)
        Assert.Equal(CObj(#9/14/2004#), Graph.HigherXBound)

        ' An empty table adds an empty set and leaves the axis type to the next bind
        Graph = Bind(SampleData().Clone(), "X")
        ' Clone copies the schema without rows, so the first bind adds a set with no points.
        ' Rebinding the full data adds a second set of 12 points, and the axis stays numeric.
        Assert.False(Graph.UsesDateXAxis)
        Graph.DataSource = SampleData()
        Graph.DataBind()
        Assert.False(Graph.UsesDateXAxis)
        Assert.Equal(12, Graph.Sets(1).Points.Length)
    End Sub

    <Fact>
    Public Sub Render_EveryOutput_IsRefusedByTheLicenceCheck()
        Dim Graph As New LineGraph
        Graph.ImageWidth = 400
        Graph.ImageHeight = 300
        Graph.AddPointSet(Numbers(1, 2, 3), Numbers(1, 3, 2))
        ' A GUID under the temp folder is a name no other run uses, so the File.Exists check can
        ' only find a file this call wrote.
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())

        ' The ClientLicense shown refuses every request, so CreateGraphFile, CreateGraphBitmap and
        ' CreateGraphSessionVariable each throw "not licensed for use", and no .gif is written
        ' under the given name.
        Dim Refusal As Exception = Assert.Throws(Of Exception)(Sub() Graph.CreateGraphFile(FileName))
        Assert.Contains("not licensed for use", Refusal.Message)
        Assert.False(IO.File.Exists(FileName & ".gif"))
        Refusal = Assert.Throws(Of Exception)(Function() Graph.CreateGraphBitmap())
        Assert.Contains("not licensed for use", Refusal.Message)
        Refusal = Assert.Throws(Of Exception)(Sub() Graph.CreateGraphSessionVariable("Graph"))
        Assert.Contains("not licensed for use", Refusal.Message)
    End Sub

    <Fact>
    Public Sub ReleaseAndClearPoints_ResetAsDocumented()
        Dim Graph As New LineGraph
        Graph.AddPointSet(Numbers(1, 2), Numbers(5, 6))
        Graph.AddPointSet(Numbers(3, 4), Numbers(7, 8))
        ' ClearPoints empties the points of each set but keeps the sets and their colours; the
        ' second set's default line colour is blue.
        Graph.ClearPoints()
        Assert.Equal(2, Graph.NumSets)
        Assert.Null(Graph.Sets(0).Points)
        Assert.Null(Graph.Sets(1).Points)
        Assert.Equal(Color.Blue, Graph.Sets(1).LineColor)

        Graph.ImageWidth = 400
        Graph.GraphType = LineGraph.GraphTypes.ScatterPlot
        ' Release resets the whole graph: no sets, image width 0, both bounds back to 0 to 100,
        ' eight minor X ticks and a line graph again.
        Graph.Release()
        Assert.Equal(0, Graph.NumSets)
        Assert.Equal(0, Graph.ImageWidth)
        Assert.Equal({0.0, 100.0}, {Convert.ToDouble(Graph.LowerXBound), Convert.ToDouble(Graph.HigherXBound)})
        Assert.Equal({0.0, 100.0}, {Graph.LowerYBound, Graph.HigherYBound})
        Assert.Equal(8, Graph.MinorTicksXAxis)
        Assert.Equal(LineGraph.GraphTypes.Line, Graph.GraphType)

        ' Dates can be added again after a date graph is released
        Graph.AddPointSet(Numbers(#1/1/2001#, #1/1/2002#), Numbers(1, 2))
        Graph.Release()
        Graph.AddPointSet(Numbers(#5/1/2003#, #1/1/2003#), Numbers(3, 4))
        Assert.True(Graph.UsesDateXAxis)
        Assert.Equal(CObj(#1/1/2003#), Graph.LowerXBound)
        Assert.Equal(CObj(#5/1/2003#), Graph.HigherXBound)
    End Sub

    <Fact>
    Public Sub AddPointSet_NothingOrEmpty_AddsNoSetAndKeepsPreviousColours()
        Dim Graph As New LineGraph
        Dim Empty As New ArrayList
        ' A Nothing or empty list on either side adds no set through any overload, so only this
        ' first set remains, still red with square markers.
        Graph.AddPointSet(Numbers(1, 2), Numbers(1, 2))
        Graph.AddPointSet(Nothing, Numbers(1))
        Graph.AddPointSet(Numbers(1), Empty)
        Graph.AddPointSet(Nothing, Numbers(1), Color.Lime, LineGraph.PointStyles.Plus)
        Graph.AddPointSet(Empty, Numbers(1), Color.Lime, Color.Lime, LineGraph.PointStyles.Plus)
        Graph.AddPointSet(Numbers(1), Nothing, Color.Lime)
        Graph.AddPointSet(Numbers(1), Empty, Color.Lime, Color.Lime)

        Assert.Equal(1, Graph.NumSets)
        Assert.Equal({Color.Red, Color.Red}, {Graph.Sets(0).LineColor, Graph.Sets(0).PointColor})
        Assert.Equal(LineGraph.PointStyles.Square, Graph.Sets(0).PointStyle)
    End Sub

    <Fact>
    Public Sub BoundSetters_IgnoredWhileAutoSizing_ThenTakeNumbersAndDates()
        Dim Graph As New LineGraph
        ' UseAutoSize is on by default, so these setters are ignored and the bounds keep their
        ' empty-graph values, lower at Double.MaxValue and higher at Double.MinValue, which let
        ' the first point set both ends.
        Graph.LowerXBound = 5
        Graph.HigherXBound = 50
        Graph.LowerYBound = 5
        Graph.HigherYBound = 50
        Assert.Equal(CObj(Double.MaxValue), Graph.LowerXBound)
        Assert.Equal(CObj(Double.MinValue), Graph.HigherXBound)
        Assert.Equal({Double.MaxValue, Double.MinValue}, {Graph.LowerYBound, Graph.HigherYBound})

        ' With auto-sizing off, an X bound takes a number, numeric text read as a Double, or a
        ' Date; other text and other objects leave the previous value.
        Graph.UseAutoSize = False
        Graph.LowerXBound = "7"
        Graph.LowerXBound = "not a number"
        Graph.HigherXBound = #1/1/2003#
        Graph.HigherXBound = New Object
        Graph.LowerYBound = 5
        Graph.HigherYBound = 50
        Assert.Equal(CObj(7.0), Graph.LowerXBound)
        Assert.Equal(CObj(#1/1/2003#), Graph.HigherXBound)
        Assert.Equal({5.0, 50.0}, {Graph.LowerYBound, Graph.HigherYBound})
    End Sub

    <Fact>
    Public Sub SizeAndTickSetters_ClampToTheirMinimums()
        Dim Graph As New LineGraph
        ' A width of 1 and a height of 0 both come back as 50.
        Graph.ImageWidth = 1
        Graph.ImageHeight = 0
        Assert.Equal({50, 50}, {Graph.ImageWidth, Graph.ImageHeight})
        Graph.ImageWidth = 2
        Assert.Equal(2, Graph.ImageWidth)

        ' Major tick counts are held at 2 or more, which keeps the divisor count minus one in the
        ' axis step above zero; minor tick counts are held at 0 or more.
        Graph.MajorTicksXAxis = 1
        Graph.MajorTicksYAxis = -3
        Graph.MinorTicksXAxis = -1
        Graph.MinorTicksYAxis = -5
        Assert.Equal({2, 2, 0, 0}, {Graph.MajorTicksXAxis, Graph.MajorTicksYAxis, Graph.MinorTicksXAxis, Graph.MinorTicksYAxis})
        Graph.MinorTicksXAxis = 0
        Assert.Equal(0, Graph.MinorTicksXAxis)
    End Sub

    <Fact>
    Public Sub DataBind_RowWithTextX_ThrowsNotNumerical()
        ' Columns added without a type hold text, so X is judged by content: "1" is accepted and
        ' "two" fails the whole bind with "not a numerical type".
        Dim Data As New DataSet
        Dim Table As DataTable = Data.Tables.Add("Position")
        Table.Columns.Add("X")
        Table.Columns.Add("Y")
        Table.Rows.Add("1", "5")
        Table.Rows.Add("two", "6")

        Dim Failure As Exception = Assert.Throws(Of Exception)(Function() Bind(Data, "X"))
        Assert.Contains("not a numerical type", Failure.Message)
    End Sub
End Class
