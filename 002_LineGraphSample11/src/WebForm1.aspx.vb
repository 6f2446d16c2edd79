Public Class WebForm1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim PointSetX As ArrayList = New ArrayList
        Dim PointSetY As ArrayList = New ArrayList
        Dim NumberLines As Integer
        Dim NumberPoints As Integer
        Dim rng As Random = New Random
        Dim CX As Integer
        Dim CY As Integer


        ' The web control dimensions are used to pass the image size on to the control

        LineGraph1.ImageWidth = CType(Me.Image1.Width.Value, Integer)
        LineGraph1.ImageHeight = CType(Me.Image1.Height.Value, Integer)

        '====================================================================================
        ' Copy the miscellaneous control settings to the line graph control
        '====================================================================================

        LineGraph1.TitleCaption = Me.TextBoxTitle.Text

        LineGraph1.XAxisCaption = Me.TextBoxH.Text
        LineGraph1.YAxisCaption = Me.TextBoxV.Text

        Try
            LineGraph1.BackColor = System.Drawing.Color.FromName(Me.TextBackColor.Text)
            If Not LineGraph1.BackColor.IsKnownColor Then LineGraph1.BackColor = System.Drawing.Color.White
        Catch
            LineGraph1.BackColor = System.Drawing.Color.White
        End Try

        Try
            LineGraph1.ForeColor = System.Drawing.Color.FromName(Me.TextGraphColor.Text)
            If Not LineGraph1.ForeColor.IsKnownColor Then LineGraph1.ForeColor = System.Drawing.Color.White
        Catch
            LineGraph1.ForeColor = System.Drawing.Color.White
        End Try

        If LineGraph1.BackColor.GetBrightness < 0.4 Then
            LineGraph1.AxisColor = System.Drawing.Color.White
        Else
            LineGraph1.AxisColor = System.Drawing.Color.Black
        End If

        '--------------------------------------------------
        ' The checkboxes have the graph types, image formats, and the axis type
        '--------------------------------------------------

        If Me.CheckBoxLine.Checked Then
            LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.Line
        Else
            LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.ScatterPlot
        End If

        If Me.CheckBoxPNG.Checked Then
            LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.PNG
        Else
            LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.GIF
        End If


        LineGraph1.UseBoxAxis = Me.CheckBoxBox.Checked


        '----------------------------------------------------
        ' Processing to write the major and minor ticks to the line graph control
        '----------------------------------------------------
        Try
            LineGraph1.MajorTicksXAxis = CType(Me.TextBoxMajor.Text, Integer)
        Catch
            LineGraph1.MajorTicksXAxis = 5
        End Try

        Try
            LineGraph1.MajorTicksYAxis = CType(Me.TextBoxMajor.Text, Integer)
        Catch
            LineGraph1.MajorTicksYAxis = 5
        End Try

        Try
            LineGraph1.MinorTicksXAxis = CType(Me.TextBoxMinor.Text, Integer)
        Catch
            LineGraph1.MinorTicksXAxis = 1
        End Try

        Try
            LineGraph1.MinorTicksYAxis = CType(Me.TextBoxMinor.Text, Integer)
        Catch
            LineGraph1.MinorTicksYAxis = 1
        End Try

        ' Write it back: If ticks not set on control then the minimum values 
        ' are set automatically. 

        Me.TextBoxMajor.Text = LineGraph1.MajorTicksXAxis.ToString
        Me.TextBoxMinor.Text = LineGraph1.MinorTicksXAxis.ToString

        '----------------------------------------------------
        ' Processing to generate the number of lines and points on the graph.  The number of lines and
        ' points can be set in text boxes on the form
        '----------------------------------------------------

        '----------------------------------------------------
        ' Number of lines to draw.

        Try
            NumberLines = CType(Me.TextBoxLines.Text, Integer)
        Catch
            NumberLines = 1
        End Try

        If NumberLines < 0 Then
            NumberLines = 1
        End If

        '----------------------------------------------------
        ' Number of points to draw.

        Try
            NumberPoints = CType(Me.TextBoxPoints.Text, Integer)
        Catch
            NumberPoints = 10
        End Try

        If NumberPoints < 2 Then
            NumberPoints = 2
        End If

        '----------------------------------------------------
        ' Loop to make the number of lines.  Called once for each line to draw 
        '----------------------------------------------------

        For CY = 1 To NumberLines

            '----------------------------------------------------
            ' Loop to make the number of points.  Called once for each point.
            '----------------------------------------------------
            For CX = 1 To NumberPoints

                Select Case Me.DropDownX.SelectedIndex

                    Case 0      ' Number

                        PointSetX.Add(rng.Next(-10, 100))

                    Case 1      ' Year

                        PointSetX.Add(New DateTime(rng.Next(1900, 2010), 1, 1))


                    Case 2      '   Month

                        PointSetX.Add(New DateTime(2003, rng.Next(1, 13), 1))

                    Case 3      '   Time

                        PointSetX.Add(New DateTime(2003, 1, 1, rng.Next(0, 24), rng.Next(0, 60), 0))

                End Select

                ' The second axis is defined a number of integer values.

                PointSetY.Add(rng.Next(-10, 100))

            Next

            '----------------------------------------------------
            ' The line graph includes a function for setting a variable with the whole line.
            ' It would be possible to use DataPoints.Add for each point for dynamic data
            '----------------------------------------------------

            LineGraph1.AddPointSet(PointSetX, PointSetY)
            PointSetX.Clear()
            PointSetY.Clear()

        Next

        LineGraph1.CreateGraphSessionVariable("RandomGraph")

        Me.Image1.ImageUrl = "ReturnImage.aspx?Name=RandomGraph"


    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim NewDataSet As DataSet = New DataSet
        Dim NumberLines As Integer
        Dim NumberPoints As Integer

        ' The web control dimensions are used to pass the image size on to the control

        LineGraph1.ImageWidth = CType(Me.Image1.Width.Value, Integer)
        LineGraph1.ImageHeight = CType(Me.Image1.Height.Value, Integer)

        '====================================================================================
        ' Copy the miscellaneous control settings to the line graph control
        '====================================================================================

        LineGraph1.TitleCaption = Me.TextBoxTitle.Text

        LineGraph1.XAxisCaption = Me.TextBoxH.Text
        LineGraph1.YAxisCaption = Me.TextBoxV.Text

        Try
            LineGraph1.BackColor = System.Drawing.Color.FromName(Me.TextBackColor.Text)
            If Not LineGraph1.BackColor.IsKnownColor Then LineGraph1.BackColor = System.Drawing.Color.White
        Catch
            LineGraph1.BackColor = System.Drawing.Color.White
        End Try

        Try
            LineGraph1.ForeColor = System.Drawing.Color.FromName(Me.TextGraphColor.Text)
            If Not LineGraph1.ForeColor.IsKnownColor Then LineGraph1.ForeColor = System.Drawing.Color.White
        Catch
            LineGraph1.ForeColor = System.Drawing.Color.White
        End Try

        If LineGraph1.BackColor.GetBrightness < 0.4 Then
            LineGraph1.AxisColor = System.Drawing.Color.White
        Else
            LineGraph1.AxisColor = System.Drawing.Color.Black
        End If

        '--------------------------------------------------
        ' The checkboxes have the graph types, image formats, and the axis type
        '--------------------------------------------------

        If Me.CheckBoxLine.Checked Then
            LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.Line
        Else
            LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.ScatterPlot
        End If

        If Me.CheckBoxPNG.Checked Then
            LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.PNG
        Else
            LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.GIF
        End If


        LineGraph1.UseBoxAxis = Me.CheckBoxBox.Checked

        '----------------------------------------------------
        ' Processing to write the major and minor ticks to the line graph control
        '----------------------------------------------------
        Try
            LineGraph1.MajorTicksXAxis = CType(Me.TextBoxMajor.Text, Integer)
        Catch
            LineGraph1.MajorTicksXAxis = 5
        End Try

        Try
            LineGraph1.MajorTicksYAxis = CType(Me.TextBoxMajor.Text, Integer)
        Catch
            LineGraph1.MajorTicksYAxis = 5
        End Try

        Try
            LineGraph1.MinorTicksXAxis = CType(Me.TextBoxMinor.Text, Integer)
        Catch
            LineGraph1.MinorTicksXAxis = 1
        End Try

        Try
            LineGraph1.MinorTicksYAxis = CType(Me.TextBoxMinor.Text, Integer)
        Catch
            LineGraph1.MinorTicksYAxis = 1
        End Try

        ' Write it back: If ticks not set on control then the minimum values 
        ' are set automatically. 

            Me.TextBoxMajor.Text = LineGraph1.MajorTicksXAxis.ToString
            Me.TextBoxMinor.Text = LineGraph1.MinorTicksXAxis.ToString

        '----------------------------------------------------
        ' Processing to generate the number of lines and points on the graph.  The number of lines and
        ' points can be set in text boxes on the form
        '----------------------------------------------------

        '----------------------------------------------------
        ' Number of lines to draw.

        Try
            NumberLines = CType(Me.TextBoxLines.Text, Integer)
        Catch
            NumberLines = 1
        End Try

        If NumberLines < 0 Then
            NumberLines = 1
        End If

        '----------------------------------------------------
        ' Number of points to draw.

        Try
            NumberPoints = CType(Me.TextBoxPoints.Text, Integer)
        Catch
            NumberPoints = 10
        End Try

        If NumberPoints < 2 Then
            NumberPoints = 2
        End If


        NewDataSet.ReadXml(Page.MapPath(".") & "\XMLFile1.xml")

        ' Copy the data into the line graph control

        LineGraph1.DataSource = NewDataSet
        LineGraph1.DataMember = "Position"

        '----------------------------------------------------
        ' The type of data determines which field is used for the X axis
        ' The Y axis is always the same
        '----------------------------------------------------

        Select Case DropDownX.SelectedIndex

            Case 0   ' Number

                LineGraph1.DataFieldX = "X"

            Case 1   ' Year

                LineGraph1.DataFieldX = "Date"

            Case 2   '   Month

                LineGraph1.DataFieldX = "Date"

            Case 3   '   Time

                LineGraph1.DataFieldX = "Time"


        End Select

        LineGraph1.DataFieldY = "Y"
        LineGraph1.DataBind()


        LineGraph1.CreateGraphSessionVariable("DataSetGraph")

        Me.Image1.ImageUrl = "ReturnImage.aspx?Name=DataSetGraph"

    End Sub

End Class
