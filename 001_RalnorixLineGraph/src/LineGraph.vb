' Builds a line or scatter chart image on the server with System.Drawing, inside a WebControl that
' writes no markup of its own. Point sets arrive through the AddPointSet overloads or through data
' binding to a DataSet table. The first X value of the first set with data decides whether the X
' axis is numeric or DateTime for every later set, and while UseAutoSize is on each added point
' widens the shared X and Y bounds. CreateGraphFile, CreateGraphSessionVariable and
' CreateGraphBitmap each run one pipeline: check the cached licence state, validate size and
' bounds, build the bitmap and the shared Graphics g, lay out the plot area, draw captions, lines
' and markers, then output and dispose the image. The drawing helpers map data to pixels through
' the origin and plot-size fields that layout fills, so they only work while a Create call holds
' g.
Option Explicit On 
Option Strict On

Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Text
Imports System.IO
<ToolboxData("<{0}:LineGraph runat=server></{0}:LineGraph>"), _
 DefaultProperty("TitleCaption")> _
 Partial Public Class LineGraph
    Inherits System.Web.UI.WebControls.WebControl
    ''' <summary>
    ''' Count of sets that hold data. Sets may have more slots than this, and a new set always goes
    ''' in at index mNumSets, after which this is incremented.
    ''' </summary>
    Private mNumSets As Integer = 0
    ''' <summary>
    ''' Image size in pixels. It is zero until set, every Create method throws while it is below the
    ''' 50-pixel minimum, and Release puts it back to zero.
    ''' </summary>
    Private mImageWidth As Integer = 0
    Private mImageHeight As Integer = 0
    Private mXAxisCaption As String = ""
    Private mYAxisCaption As String = ""
    Private mTitleCaption As String = ""
    Private mBackColor As Color = Color.White
    Private mAxisColor As Color = Color.Black
    Private mCaptionColor As Color = Color.Blue
    ''' <summary>
    ''' Nothing means a default sans-serif font is chosen at draw time. Each Create call replaces
    ''' this with a pixel-unit font, so the font chosen then is the starting point for the next
    ''' call.
    ''' </summary>
    Private mCaptionFont As Font
    ''' <summary>
    ''' Rebuilt as a 9-point serif font on every Create call and used for all tick labels and for
    ''' measuring them.
    ''' </summary>
    Private mLabelFont As Font
    Private mUseProportionalFont As Boolean = False
    ''' <summary>
    ''' While True, the four bound setters ignore their values and every added point widens the
    ''' bounds. The axis-type detection turns it back on whenever it resets the X bounds.
    ''' </summary>
    Private mUseAutoSize As Boolean = True
    ''' <summary>
    ''' X bounds are Object so they can hold a boxed Double, Single, Integer or DateTime. Starting
    ''' at the opposite extremes lets the first autosized point set both bounds to its own X.
    ''' </summary>
    Private mLowerXBound As Object = Double.MaxValue
    Private mHigherXBound As Object = Double.MinValue
    ''' <summary>
    ''' Y bounds are plain Doubles and start at the opposite extremes for the same reason as the X
    ''' bounds.
    ''' </summary>
    Private mLowerYBound As Double = Double.MaxValue
    Private mHigherYBound As Double = Double.MinValue
    ''' <summary>
    ''' Kept at 2 or more by the setters, since the label code divides by the tick count minus one.
    ''' </summary>
    Private mMajorTicksXAxis As Integer = 4
    Private mMajorTicksYAxis As Integer = 4
    Private mMinorTicksXAxis As Integer = 1
    Private mMinorTicksYAxis As Integer = 1
    ''' <summary>
    ''' Not initialised, so it starts as GIF, the enum's zero value.
    ''' </summary>
    Private mImageFormat As ImageFormats
    Private mGrid As GridTypes = GridTypes.None
    Private mPointSize As PointSizes = PointSizes.Small
    Private mForeColor As Color = Color.White
    Private mGraphType As GraphTypes = GraphTypes.Line
    ''' <summary>
    ''' UseDefault until the first set with data decides; then True for a DateTime X axis or False
    ''' for a numeric one. It stays so until Release.
    ''' </summary>
    Private mUsesDateXAxis As TriState = TriState.UseDefault
    Private mUseBoxAxis As Boolean = False
    ''' <summary>
    ''' Indicator arrays start empty and grow by one element per Add call.
    ''' </summary>
    Private mIndicatorLines() As Double = {}
    Private mIndicatorAreas() As IndicatorArea = {}
    Private mIndicatorColor As Color = Color.Tomato
    ''' <summary>
    ''' Column names read by OnDataBinding for X and Y; DataMember names the table within
    ''' DataSource.
    ''' </summary>
    Private mDataFieldX As String
    Private mDataFieldY As String
    Private mDataMember As String
    Private mDataSource As DataSet
    ''' <summary>
    ''' Starts Invalid so the first Create call verifies the licence. Once it is Valid or
    ''' DemoVersion the result is cached for the life of this instance and not checked again.
    ''' </summary>
    Private mLicenseState As LicenseStates = LicenseStates.Invalid
    Private mLicensed As Boolean = True
    'Graph specific variables
    Public Sets(0) As SetType
    ''' <summary>
    ''' mWorkingImage and g exist only during a Create call. Each call creates them and disposes
    ''' them before returning, or when saving throws.
    ''' </summary>
    Private mWorkingImage As Bitmap
    Private g As Graphics
    ''' <summary>
    ''' Pixel position of the plot's lower-left corner, filled by DiscoverImageBounds and used by
    ''' every mapping from data to pixels.
    ''' </summary>
    Private mImageOrigin As Point
    ''' <summary>
    ''' Negative: it is the title band's bottom minus the origin's Y, so mImageOrigin.Y plus this
    ''' value is the plot's top edge. The mapping code negates it to get a positive height.
    ''' </summary>
    Private mImageHeightAfterOrigin As Integer
    ''' <summary>
    ''' Plot width in pixels to the right of the origin; X values between the bounds are spread over
    ''' it.
    ''' </summary>
    Private mImageWidthAfterOrigin As Integer
    ''' <summary>
    ''' Top-left point where the X axis caption is drawn, centred under the plot.
    ''' </summary>
    Private mImageXAxisPoint As Point
    ''' <summary>
    ''' Top-left corner where the rotated Y caption image is placed.
    ''' </summary>
    Private mYAxisLabel As Point
    Private mTitleLabel As Point
    ''' <summary>
    ''' Set only when UseProportionalFont is on: the smaller image side divided by 15, rounded to an
    ''' Integer.
    ''' </summary>
    Private mFontPixelSize As Integer
    ''' <summary>
    ''' mFirstLine and mPrevPoint carry the previous point between AddPointConnecting calls.
    ''' mPrevPoint's Y is measured up from the image bottom, not down from the top.
    ''' </summary>
    Private mFirstLine As Boolean
    Private mPrevPoint As PointF
    ''' <summary>
    ''' Default palettes indexed by set number modulo the two counts below, which must equal the
    ''' array sizes filled in New.
    ''' </summary>
    Private Colours() As Color
    Private DefaultPointStyles() As PointStyles
    Private mNumberDefaultColours As Integer = 9
    Private mNumberPossiblePointStyles As Integer = 11
    ''' <summary>
    ''' Minimum size in pixels. The size setters substitute these for values below 2, and each
    ''' Create method rejects anything smaller.
    ''' </summary>
    Private mMinImageWidth As Integer = 50
    Private mMinImageHeight As Integer = 50
    ''' <summary>
    ''' Padding unit for layout; DiscoverImageBounds doubles it into xyBuffer.
    ''' </summary>
    Private mAxisBuffer As Integer = 4
    ''' <summary>
    ''' Text drawn across the plot when the licence is in demo mode.
    ''' </summary>
    Private mDemoText As String = "WWW.RALNORIX.COM"
    Private Enum LicenseStates
        Valid
        DemoVersion
        Invalid
    End Enum
    ''' <summary>
    ''' AddIndicatorArea fills only Start and Finish; the date fields keep their default value.
    ''' </summary>
    Friend Structure IndicatorArea
        Friend Start As Double
        Friend Finish As Double
        Friend StartDate As Date
        Friend FinishDate As Date
    End Structure
    Public Enum GraphTypes As Integer
        ScatterPlot = 0
        Line = 1
    End Enum
    Public Enum GridTypes As Integer
        None = 0
        Vertical = 1
        Horizontal = 2
        Both = 3
    End Enum
    Public Enum ImageFormats As Integer
        GIF = 0
        PNG = 1
    End Enum
    Public Enum PointSizes As Integer
        Small = 0
        Medium = 1
        Large = 2
    End Enum
    ''' <summary>
    ''' Empty is the zero value a fresh SetType gets and matches no drawing case. None draws no
    ''' marker, but on a line graph the set's connecting line is still drawn, since line drawing
    ''' never reads PointStyle.
    ''' </summary>
    Public Enum PointStyles As Integer
        Empty = 0
        None = 1
        SinglePixel = 2
        Plus = 3
        Circle = 4
        Diamond = 5
        Square = 6
        Pyramid = 7
        Triangle = 8
        CircleF = 9
        DiamondF = 10
        SquareF = 11
        PyramidF = 12
        TriangleF = 13
    End Enum
    ''' <summary>
    ''' For a date point Value.X stays 0 and the X value lives in ValueDate. Value.Y always holds
    ''' the Y value, stored as Single.
    ''' </summary>
    Structure SetPoint
        Friend Value As PointF
        Friend ValueDate As DateTime
        Friend ValueIsDate As Boolean
    End Structure
    ''' <summary>
    ''' LineColor, PointColor and PointStyle get palette defaults when a set is added. The colour
    ''' overloads of AddPointSet overwrite them afterwards.
    ''' </summary>
    Public Structure SetType
        Public LineColor As Color
        Public PointColor As Color
        Friend Points() As SetPoint
        Public PointStyle As PointStyles
    End Structure
    ''' <summary>
    ''' Fills the default palettes. Their order gives set 0 red squares and set 1 blue diamonds,
    ''' with colours repeating every 9 sets and styles every 11.
    ''' </summary>
    Public Sub New()
        ReDim Colours(mNumberDefaultColours - 1)
        Colours(0) = Color.Red
        Colours(1) = Color.Blue
        Colours(2) = Color.Green
        Colours(3) = Color.Teal
        Colours(4) = Color.Purple
        Colours(5) = Color.Black
        Colours(6) = Color.Orange
        Colours(7) = Color.DarkGreen
        Colours(8) = Color.Brown
        ReDim DefaultPointStyles(mNumberPossiblePointStyles - 1)
        DefaultPointStyles(0) = PointStyles.Square
        DefaultPointStyles(1) = PointStyles.Diamond
        DefaultPointStyles(2) = PointStyles.Pyramid
        DefaultPointStyles(3) = PointStyles.Triangle
        DefaultPointStyles(4) = PointStyles.Circle
        DefaultPointStyles(5) = PointStyles.Plus
        DefaultPointStyles(6) = PointStyles.SquareF
        DefaultPointStyles(7) = PointStyles.DiamondF
        DefaultPointStyles(8) = PointStyles.PyramidF
        DefaultPointStyles(9) = PointStyles.TriangleF
        DefaultPointStyles(10) = PointStyles.CircleF
    End Sub
    Public ReadOnly Property NumSets() As Integer
        Get
            Return mNumSets
        End Get
    End Property
    <Bindable(True), _
     Category("Size")> _
     Public Property ImageWidth() As Integer
        Get
            Return mImageWidth
        End Get
        Set(ByVal Value As Integer)
            ' Values below 2 become the 50-pixel minimum, but 2 to 49 are stored as given and make
            ' every Create call throw; for example 30 is kept here and rejected later.
            If Value < 2 Then
                Value = mMinImageWidth
            End If
            mImageWidth = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Size")> _
     Public Property ImageHeight() As Integer
        Get
            Return mImageHeight
        End Get
        Set(ByVal Value As Integer)
            ' Same rule as ImageWidth, against mMinImageHeight.
            If Value < 2 Then
                Value = mMinImageHeight
            End If
            mImageHeight = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Captions")> _
     Public Property XAxisCaption() As String
        Get
            Return mXAxisCaption
        End Get
        Set(ByVal Value As String)
            mXAxisCaption = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Captions")> _
    Public Property YAxisCaption() As String
        Get
            Return mYAxisCaption
        End Get
        Set(ByVal Value As String)
            mYAxisCaption = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return mBackColor
        End Get
        Set(ByVal Value As Color)
            mBackColor = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property AxisColor() As Color
        Get
            Return mAxisColor
        End Get
        Set(ByVal Value As Color)
            mAxisColor = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property CaptionColor() As Color
        Get
            Return mCaptionColor
        End Get
        Set(ByVal Value As Color)
            mCaptionColor = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Captions")> _
     Public Property TitleCaption() As String
        Get
            Return mTitleCaption
        End Get
        Set(ByVal Value As String)
            mTitleCaption = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Captions")> _
     Public Property CaptionFont() As Font
        Get
            Return mCaptionFont
        End Get
        Set(ByVal Value As Font)
            mCaptionFont = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Captions")> _
    Public Property UseProportionalFont() As Boolean
        Get
            Return mUseProportionalFont
        End Get
        Set(ByVal Value As Boolean)
            mUseProportionalFont = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
    Public Property UseAutoSize() As Boolean
        Get
            Return mUseAutoSize
        End Get
        Set(ByVal Value As Boolean)
            mUseAutoSize = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property UseBoxAxis() As Boolean
        Get
            Return mUseBoxAxis
        End Get
        Set(ByVal Value As Boolean)
            mUseBoxAxis = Value
        End Set
    End Property
    ''' <summary>
    ''' False both while the axis type is undecided and when it is numeric; True only after a set
    ''' has chosen a DateTime axis.
    ''' </summary>
    Public ReadOnly Property UsesDateXAxis() As Boolean
        Get
            Return mUsesDateXAxis = TriState.True
        End Get
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property LowerXBound() As Object
        Get
            Return mLowerXBound
        End Get
        Set(ByVal Value As Object)
            ' Ignored while UseAutoSize is on, so assignments made before turning it off are lost.
            If mUseAutoSize = True Then Exit Property
            'Allow a date time to be set
            If Value.GetType Is GetType(DateTime) Then
                mLowerXBound = Value
            Else
                'Ignore values that cannot be converted to a number.
                Dim newdouble As Double
                Try
                    newdouble = Convert.ToDouble(Value)
                Catch
                    Exit Property
                End Try
                mLowerXBound = newdouble
            End If
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property HigherXBound() As Object
        Get
            Return mHigherXBound
        End Get
        Set(ByVal Value As Object)
            ' Same rules as LowerXBound.
            If mUseAutoSize = True Then Exit Property
            'Allow a date time to be set
            If Value.GetType Is GetType(DateTime) Then
                mHigherXBound = Value
            Else
                'Ignore values that cannot be converted to a number.
                Dim newdouble As Double
                Try
                    newdouble = Convert.ToDouble(Value)
                Catch
                    Exit Property
                End Try
                mHigherXBound = newdouble
            End If
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property LowerYBound() As Double
        Get
            Return mLowerYBound
        End Get
        Set(ByVal Value As Double)
            ' Changes only while UseAutoSize is off, like the X bounds; no conversion is needed
            ' since the type is Double.
            If mUseAutoSize = True Then Exit Property
            mLowerYBound = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property HigherYBound() As Double
        Get
            Return mHigherYBound
        End Get
        Set(ByVal Value As Double)
            If mUseAutoSize = True Then Exit Property
            mHigherYBound = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property MajorTicksXAxis() As Integer
        Get
            Return mMajorTicksXAxis
        End Get
        Set(ByVal Value As Integer)
            ' Two ticks, one at each end, is the minimum. The label code divides by the tick count
            ' minus one, which must not be zero.
            If Value < 2 Then Value = 2
            mMajorTicksXAxis = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property MajorTicksYAxis() As Integer
        Get
            Return mMajorTicksYAxis
        End Get
        Set(ByVal Value As Integer)
            If Value < 2 Then Value = 2
            mMajorTicksYAxis = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property MinorTicksXAxis() As Integer
        Get
            Return mMinorTicksXAxis
        End Get
        Set(ByVal Value As Integer)
            ' The value is stored first and then replaced by 0 if negative, so a negative count
            ' becomes 0.
            mMinorTicksXAxis = Value
            If Value < 0 Then mMinorTicksXAxis = 0
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property MinorTicksYAxis() As Integer
        Get
            Return mMinorTicksYAxis
        End Get
        Set(ByVal Value As Integer)
            mMinorTicksYAxis = Value
            If Value < 0 Then mMinorTicksYAxis = 0
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property GraphType() As GraphTypes
        Get
            Return mGraphType
        End Get
        Set(ByVal Value As GraphTypes)
            mGraphType = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
    Public Property ImageFormat() As ImageFormats
        Get
            Return mImageFormat
        End Get
        Set(ByVal Value As ImageFormats)
            mImageFormat = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property Grid() As GridTypes
        Get
            Return mGrid
        End Get
        Set(ByVal Value As GridTypes)
            mGrid = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property PointSize() As PointSizes
        Get
            Return mPointSize
        End Get
        Set(ByVal Value As PointSizes)
            mPointSize = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return mForeColor
        End Get
        Set(ByVal Value As Color)
            mForeColor = Value
        End Set
    End Property
    <Bindable(True), _
     Category("Appearance")> _
     Public Property IndicatorColor() As Color
        Get
            Return mIndicatorColor
        End Get
        Set(ByVal Value As Color)
            mIndicatorColor = Value
        End Set
    End Property
    <TypeConverter(GetType(System.Web.UI.Design.DataSourceConverter))> Public Property DataFieldX() As String
        Get
            Return mDataFieldX
        End Get
        Set(ByVal Value As String)
            mDataFieldX = Value
        End Set
    End Property
    <TypeConverter(GetType(System.Web.UI.Design.DataSourceConverter))> Public Property DataFieldY() As String
        Get
            Return mDataFieldY
        End Get
        Set(ByVal Value As String)
            mDataFieldY = Value
        End Set
    End Property
    <TypeConverter(GetType(System.Web.UI.Design.DataSourceConverter))> Public Property DataMember() As String
        Get
            Return mDataMember
        End Get
        Set(ByVal Value As String)
            mDataMember = Value
        End Set
    End Property
    <TypeConverter(GetType(System.Web.UI.Design.DataSourceConverter))> Public Property DataSource() As DataSet
        Get
            Return mDataSource
        End Get

        Set(ByVal Value As DataSet)
            mDataSource = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds one point set from the table named by DataMember, with X from DataFieldX and Y from
    ''' DataFieldY. The first row fixes the axis type if no earlier set did. Every row is then
    ''' converted for that type, and a row that fails ends binding with an exception before mNumSets
    ''' is incremented.
    ''' </summary>
    Protected Overrides Sub OnDataBinding(ByVal E As System.EventArgs)
        'Bind a set of points.
        'First make sure that the X and field exists
        If mDataSource Is Nothing Or mDataMember Is Nothing Or mDataMember = String.Empty Then
            'Dont do any databinding...go with normal methods.
            Return
        End If

        'Get our columns
        Dim XAxisColumn As DataColumn = mDataSource.Tables(mDataMember).Columns(mDataFieldX)
        ' DataTableCollection and DataColumnCollection return Nothing for a name they do not hold
        ' rather than throwing, so a wrong name only shows up when rows are read.
        Dim YAxisColumn As DataColumn = mDataSource.Tables(mDataMember).Columns(mDataFieldY)

        'Now populate it;
        Dim r As DataRow
        ' Grows Sets to mNumSets + 2 slots; the new set goes in at index mNumSets.
        ReDim Preserve Sets(mNumSets + 1)
        'Set defaults for our color.
        'If color and pointstyle already exists, change nothing, otherwise add more points using default colors
        'and lines
        Sets(mNumSets).LineColor = Colours(mNumSets Mod mNumberDefaultColours)
        Sets(mNumSets).PointColor = Colours(mNumSets Mod mNumberDefaultColours)
        Sets(mNumSets).PointStyle = DefaultPointStyles(mNumSets Mod mNumberPossiblePointStyles)

        Dim dblDump As Double
        ' A table with no rows leaves the axis type undecided for the next set.
        If mUsesDateXAxis = TriState.UseDefault And mDataSource.Tables(mDataMember).Rows.Count > 0 Then
            'check to see if we are trying to set date or numeric x values.
            Try
                dblDump = Convert.ToDouble(mDataSource.Tables(mDataMember).Rows(0)(XAxisColumn))
                'See if we need to set high and low values
                If IsNumeric(mLowerXBound) = False Then
                    'Reset bounds
                    mLowerXBound = Double.MaxValue
                    ' The bounds held DateTime values, so both go back to the Double extremes and
                    ' autosize is forced on, letting the numeric points rebuild them.
                    mHigherXBound = Double.MinValue
                    mUseAutoSize = True
                End If
                mUsesDateXAxis = TriState.False
            Catch
                ' Numeric or Integer bounds, including the field defaults and the 0 to 100 that
                ' Release leaves, become DateTime extremes and autosize is forced on. Bounds
                ' already DateTime, set while autosize was off, are kept.
                If mLowerXBound.GetType IsNot GetType(DateTime) Then
                    mLowerXBound = DateTime.MaxValue
                    mHigherXBound = DateTime.MinValue
                    mUseAutoSize = True
                End If
                mUsesDateXAxis = TriState.True
            End Try
        End If

        For Each r In mDataSource.Tables(mDataMember).Rows
            If mUsesDateXAxis = TriState.False Then
                'Its numeric! Join these points using our method.
                Try
                    ' Any failure converting X or Y lands here and is reported with this one
                    ' message. Points from earlier rows stay in slot mNumSets.
                    AddPoint(mNumSets, Convert.ToDouble(r(XAxisColumn)), Convert.ToDouble(r(YAxisColumn)))
                Catch
                    Throw New Exception("Point contains X value that is not a numerical type, as was expected.")
                End Try
            Else
                'Its a date, so do the appropriate thing. Strings are accepted as datetimes.
                'for simple data sources like the local DB
                Try
                    Dim dtDate As New DateTime
                    ' Each cell is turned into text, and the exact pattern with seven
                    ' fractional-second digits and a UTC offset is tried first. A real DateTime
                    ' cell usually fails this and comes back through DateTime.Parse of its own
                    ' ToString below.
                    dtDate = DateTime.ParseExact(r(XAxisColumn).ToString, "yyyy\-MM\-dd\THH\:mm\:ss\.fffffffzzz", System.Globalization.DateTimeFormatInfo.CurrentInfo)
                    AddPoint(mNumSets, dtDate, Convert.ToDouble(r(YAxisColumn)))
                Catch ex As Exception
                    Try
                        Dim dtDate As New DateTime
                        ' Parse uses the current culture, so a cell's text must read as a date in
                        ' the server's culture.
                        dtDate = DateTime.Parse(r(XAxisColumn).ToString)
                        AddPoint(mNumSets, dtDate, Convert.ToDouble(r(YAxisColumn)))
                    Catch
                        ' DBNull cells become an empty string, which neither parse accepts, so
                        ' they end binding here.
                        Throw New Exception("Point contains X value that is not a date/time type, as was expected.")
                    End Try
                End Try
            End If
        Next
        'Sort the points for this set
        Sort(Sets(mNumSets))
        'Increment the set counter
        mNumSets += 1
    End Sub
    Private Sub GraphControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Overridden with an empty body and no call to the base, so the control writes no HTML. The
    ''' chart exists only through the Create methods.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)


    End Sub
    ''' <summary>
    ''' Appends one Y value. GetLength(0) is the old length n, and ReDim Preserve to upper bound n
    ''' makes room for exactly one more at index n.
    ''' </summary>
    Public Sub AddIndicatorLine(ByVal ValueY As Double)
        ReDim Preserve mIndicatorLines(mIndicatorLines.GetLength(0))
        mIndicatorLines(mIndicatorLines.GetLength(0) - 1) = ValueY
    End Sub
    ''' <summary>
    ''' Appends one area the same way, filling only Start and Finish.
    ''' </summary>
    Public Sub AddIndicatorArea(ByVal Start As Double, ByVal Finish As Double)
        ReDim Preserve mIndicatorAreas(mIndicatorAreas.GetLength(0))
        mIndicatorAreas(mIndicatorAreas.GetLength(0) - 1).Start = Start
        mIndicatorAreas(mIndicatorAreas.GetLength(0) - 1).Finish = Finish
    End Sub
    ''' <summary>
    ''' The guards repeat the base overload's checks so the colour assignments below run only when a
    ''' set was really added. Otherwise Sets(mNumSets - 1) would be the previous set, or index -1
    ''' when there is none.
    ''' </summary>
    Public Sub AddPointSet(ByVal dcX As ICollection, ByVal dcY As ICollection, ByVal Color As Color, ByVal PointStyle As PointStyles)
        'Overload that sets the point and line the same color and uses a specific point set
        If dcX Is Nothing Or dcY Is Nothing Then
            'Dont do any databinding...go with normal methods.
            Return
        End If
        'Make sure each collection has points
        If dcX.Count = 0 Or dcY.Count = 0 Then Exit Sub
        ' The base overload increments mNumSets, so mNumSets - 1 is the set it just added.
        AddPointSet(dcX, dcY)
        Sets(mNumSets - 1).PointColor = Color
        Sets(mNumSets - 1).LineColor = Color
        Sets(mNumSets - 1).PointStyle = PointStyle
    End Sub
    ''' <summary>
    ''' Same as the overload above, but the line and point colours can differ.
    ''' </summary>
    Public Sub AddPointSet(ByVal dcX As ICollection, ByVal dcY As ICollection, ByVal LineColor As Color, ByVal PointColor As Color, ByVal PointStyle As PointStyles)
        'Overload that sets the point and line colors and uses a specific point set
        If dcX Is Nothing Or dcY Is Nothing Then
            'Dont do any databinding...go with normal methods.
            Return
        End If
        'Make sure each collection has points
        If dcX.Count = 0 Or dcY.Count = 0 Then Exit Sub
        AddPointSet(dcX, dcY)
        Sets(mNumSets - 1).LineColor = LineColor
        Sets(mNumSets - 1).PointColor = PointColor
        Sets(mNumSets - 1).PointStyle = PointStyle
    End Sub
    ''' <summary>
    ''' Same guards as above; only the colours are replaced, and the default point style for the
    ''' set's index stays.
    ''' </summary>
    Public Sub AddPointSet(ByVal dcX As ICollection, ByVal dcY As ICollection, ByVal Color As Color)
        'Overload that sets the point and line the same color
        If dcX Is Nothing Or dcY Is Nothing Then
            'Dont do any databinding...go with normal methods.
            Return
        End If
        'Make sure each collection has points
        If dcX.Count = 0 Or dcY.Count = 0 Then Exit Sub
        AddPointSet(dcX, dcY)
        Sets(mNumSets - 1).PointColor = Color
        Sets(mNumSets - 1).LineColor = Color
    End Sub
    ''' <summary>
    ''' Same guards as above; line and point colours are set separately and the default point style
    ''' stays.
    ''' </summary>
    Public Sub AddPointSet(ByVal dcX As ICollection, ByVal dcY As ICollection, ByVal LineColor As Color, ByVal PointColor As Color)
        'Overload that sets the point and line colors
        If dcX Is Nothing Or dcY Is Nothing Then
            'Dont do any databinding...go with normal methods.
            Return
        End If
        'Make sure each collection has points
        If dcX.Count = 0 Or dcY.Count = 0 Then Exit Sub
        AddPointSet(dcX, dcY)
        Sets(mNumSets - 1).LineColor = LineColor
        Sets(mNumSets - 1).PointColor = PointColor
    End Sub
    ''' <summary>
    ''' Pairs dcX and dcY item by item into one new set; both must be non-empty. The first X item
    ''' fixes the axis type if no set has yet. Pairing stops at the shorter collection, so 5 X
    ''' values and 3 Y values give 3 points.
    ''' </summary>
    Public Sub AddPointSet(ByVal dcX As ICollection, ByVal dcY As ICollection)
        'Adds a set based on two collections of points
        'First we make sure its a date/time.
        If dcX Is Nothing Or dcY Is Nothing Then
            'Dont do any binding...go with normal methods.
            Return
        End If
        'Make sure each collection has points
        If dcX.Count = 0 Or dcY.Count = 0 Then Exit Sub
        'Set up our points
        ReDim Preserve Sets(mNumSets)
        'Set defaults for our color.
        'If color and pointstyle already exists, change nothing, otherwise add more points using default colors
        'and lines
        Sets(mNumSets).LineColor = Colours(mNumSets Mod mNumberDefaultColours)
        ' Same palette indexing as in OnDataBinding, but Sets here grows to exactly mNumSets + 1
        ' slots.
        Sets(mNumSets).PointColor = Colours(mNumSets Mod mNumberDefaultColours)
        Sets(mNumSets).PointStyle = DefaultPointStyles(mNumSets Mod mNumberPossiblePointStyles)

        'List through both collections simultaneously, for each,
        'will call the appropriate method.
        Dim EnumX As System.Collections.IEnumerator
        EnumX = dcX.GetEnumerator()
        Dim EnumY As System.Collections.IEnumerator
        EnumY = dcY.GetEnumerator

        Dim dblDump As Double
        ' Only the first item of dcX is inspected, and only while the axis is undecided. Once an
        ' earlier set has chosen, later sets are not probed, so a numeric axis rejects DateTime
        ' items in the loop below.
        If mUsesDateXAxis = TriState.UseDefault Then
            'check to see if we are trying to set date or numeric x values.
            EnumX.MoveNext()
            Try
                dblDump = Convert.ToDouble(EnumX.Current)
                'See if we need to set high and low values
                If IsNumeric(mLowerXBound) = False Then
                    'Reset bounds
                    mLowerXBound = Double.MaxValue
                    mHigherXBound = Double.MinValue
                    mUseAutoSize = True
                End If
                mUsesDateXAxis = TriState.False
            Catch
                If mLowerXBound.GetType IsNot GetType(DateTime) Then
                    mLowerXBound = DateTime.MaxValue
                    mHigherXBound = DateTime.MinValue
                    mUseAutoSize = True
                End If
                mUsesDateXAxis = TriState.True
            End Try
            ' Rewinds X so the probed first item is also plotted; the Y enumerator has not been
            ' advanced.
            EnumX.Reset()
        End If

        ' And evaluates both MoveNext calls each time, so both enumerators advance together and
        ' the loop ends when either runs out.
        While EnumX.MoveNext And EnumY.MoveNext
            If mUsesDateXAxis = TriState.False Then
                'Its numeric! Join these points using our method.
                Try
                    AddPoint(mNumSets, Convert.ToDouble(EnumX.Current), Convert.ToDouble(EnumY.Current))
                Catch ex As Exception
                    Throw New Exception("Point contains X value that is not a numerical type")
                End Try
            ElseIf EnumX.Current.GetType Is GetType(DateTime) Then
                'Its a date, so do the appropriate thing
                Try
                    ' On a date axis only items whose type is exactly DateTime are added. Strings
                    ' and other types fall through both branches and are skipped with no error.
                    ' Building a new DateTime from Ticks leaves the Kind unspecified.
                    AddPoint(mNumSets, New DateTime(Convert.ToDateTime(EnumX.Current).Ticks), Convert.ToDouble(EnumY.Current))
                Catch
                    Throw New Exception("Point contains X value that is not a date/time type")
                End Try
            End If
        End While
        'Sort the points for this set
        Sort(Sets(mNumSets))
        'Increment the set counter
        mNumSets += 1
    End Sub
    ''' <summary>
    ''' Renders the chart and saves it to filename as GIF or PNG, adding the matching extension when
    ''' filename lacks it.
    ''' </summary>
    Public Sub CreateGraphFile(ByVal filename As String)
        ' A licence object is built on every call, but it is consulted only while the cached state
        ' is still Invalid.
        Dim LicenseObj As New Ralnorix.MachineLicense.ClientLicense

        LicenseObj.ResourceName = "LineGraph5M10"

        Dim stat As Ralnorix.MachineLicense.ValidationStatus


        ' Licensed wins over demo. If neither holds, the state stays Invalid, so the next call
        ' verifies again.
        If mLicenseState = LicenseStates.Invalid Then
            stat = LicenseObj.VerifyLicense(True)
            If LicenseObj.Licensed Then
                mLicenseState = LicenseStates.Valid
            ElseIf LicenseObj.DemoVersion Then
                mLicenseState = LicenseStates.DemoVersion
            Else
                mLicenseState = LicenseStates.Invalid
            End If

        End If

        ' Nothing is drawn without a Valid or DemoVersion state.
        If mLicenseState = LicenseStates.Invalid Then
            Throw New Exception("Ralnorix LineGraph5M control is not licensed for use.")
        End If

        'Make sure we have a minimum image size
        If mImageWidth < mMinImageWidth Then
            ' Any bitmap and Graphics still referenced from a previous call are disposed before
            ' the exception is thrown.
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image width must be at least " + mMinImageWidth.ToString)
        End If
        If mImageHeight < mMinImageHeight Then
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image height must be at least " + mMinImageHeight.ToString)
        End If

        'Make sure our bounds are correct
        If mUsesDateXAxis = TriState.True Then
            ' The bounds are compared in their own type. With autosize on and no points they are
            ' still the opposite extremes, and a single point makes lower equal higher; both cases
            ' throw, so one point at X = 5 gives bounds 5 and 5 and fails here.
            If Convert.ToDateTime(mLowerXBound) >= Convert.ToDateTime(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        Else
            If Convert.ToDouble(mLowerXBound) >= Convert.ToDouble(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        End If
        ' The Y range must be positive too, which also keeps the divisions by it in the point
        ' mapping from dividing by zero.
        If mLowerYBound >= mHigherYBound Then
            Throw New Exception("Higher Y bound must be larger than lower Y bound.")
        End If
        'Create our image and set its properties
        mLabelFont = New Font(FontFamily.GenericSerif, 9, FontStyle.Regular, GraphicsUnit.Point)
        ' Bitmap and Graphics are rebuilt on each call; the drawing helpers all draw through g,
        ' which is why it is a field.
        mWorkingImage = New Bitmap(mImageWidth, mImageHeight)
        g = Graphics.FromImage(mWorkingImage)
        ' Pixel page units make every layout number and font measurement below a pixel count.
        g.PageUnit = GraphicsUnit.Pixel
        g.CompositingMode = Drawing2D.CompositingMode.SourceOver
        ' Smoothing is off, so lines and markers are drawn aliased on whole pixels.
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        If mCaptionFont Is Nothing Then
            'Set default and make any changes appropriate if use our default
            'sets the defaults.
            If mUseProportionalFont Then
                ' The proportional size is the smaller side over 15 pixels: a 400 by 300 image
                ' gives 20-pixel captions.
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(FontFamily.GenericSansSerif, mFontPixelSize, FontStyle.Regular, GraphicsUnit.Pixel)
            Else
                ' Without a caller's font the default is 12-pixel sans-serif.
                mCaptionFont = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Pixel)
            End If
        Else
            'set our default so the correct font is selected.
            If mUseProportionalFont Then
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(mCaptionFont.FontFamily, mFontPixelSize, mCaptionFont.Style, GraphicsUnit.Pixel)
            Else
                ' A caller's font keeps its family and style, and its Size number is reused as
                ' pixels, so a 12-point font becomes 12 pixels. The field now holds this pixel
                ' font, so later calls start from it.
                mCaptionFont = New Font(mCaptionFont.FontFamily, mCaptionFont.Size, mCaptionFont.Style, GraphicsUnit.Pixel)
            End If
        End If


        'Figure out our bounding box and draw the
        'captions that go there without rotating.
        DiscoverImageBounds()
        PositionMajorAxis()
        ' The title and X caption are drawn at positions DiscoverImageBounds computed, which is
        ' why layout has to run before any drawing.
        g.DrawString(mTitleCaption, mCaptionFont, New SolidBrush(mCaptionColor), mTitleLabel.X, mTitleLabel.Y)
        g.DrawString(mXAxisCaption, mCaptionFont, New SolidBrush(mCaptionColor), mImageXAxisPoint.X, mImageXAxisPoint.Y)
        ' The Y caption goes through DrawStringRotate and reads bottom to top; an empty caption
        ' draws nothing.
        DrawStringRotate(mYAxisCaption, g, mCaptionFont, mYAxisLabel.X, mYAxisLabel.Y)

        'If the license is a demo, back fill the label
        If mLicenseState = LicenseStates.DemoVersion Then
            ' Demo mode stamps the demo text across the plot before the data is drawn, so lines
            ' and markers appear over it.
            Dim FillFont As Font
            Dim FillSize As Size
            Dim t As Integer
            'Figure out the largest font that will fit this
            'area.
            Do
                ' The point size grows from 1 until the measured text width reaches the plot
                ' width, so the loop ends at the first size at least as wide as the plot.
                t += 1
                FillFont = New Font("Arial Narrow", t, FontStyle.Bold Or FontStyle.Italic, GraphicsUnit.Point)
                FillSize = g.MeasureString(mDemoText, FillFont).ToSize
            Loop Until FillSize.Width >= mImageWidthAfterOrigin
            Dim FillColor As Color = Color.LightGray
            FillSize = g.MeasureString(mDemoText, mCaptionFont).ToSize
            ' The text starts at the origin's X and sits near the plot's vertical middle: origin Y
            ' plus half the negative plot height, moved up by half the caption font's text height.
            ' With origin 255 and plot height -224 that is 143 minus half that height.
            g.DrawString(mDemoText, FillFont, New SolidBrush(FillColor), mImageOrigin.X, Convert.ToSingle(mImageOrigin.Y + mImageHeightAfterOrigin / 2 - FillSize.Height / 2))
        End If


        ' A line graph draws every connecting line first and the markers second, so markers sit on
        ' top of lines. A scatter plot draws only markers.
        Select Case mGraphType
            Case GraphTypes.Line
                LineGraphConnecting()
                DrawPoints()
            Case GraphTypes.ScatterPlot
                DrawPoints()
        End Select

        'Now go back to drawing at proper orientation and save image
        Try
            Select Case mImageFormat
                Case ImageFormats.GIF
                    ' The extension check ignores case, so "chart" becomes "chart.gif" while
                    ' "Chart.GIF" is kept.
                    If Not filename.ToLower.EndsWith(".gif") Then
                        filename = filename & ".gif"
                    End If
                    mWorkingImage.Save(filename, Imaging.ImageFormat.Gif)
                Case ImageFormats.PNG
                    If Not filename.ToLower.EndsWith(".png") Then
                        filename = filename & ".png"
                    End If
                    mWorkingImage.Save(filename, Imaging.ImageFormat.Png)
            End Select
        Catch ex As Exception
            ' Any save failure, such as a missing folder or no write permission, releases the
            ' image and is rethrown with the original as InnerException.
            mWorkingImage.Dispose()
            g.Dispose()
            Throw New Exception("[trying to write image file]", ex)
        End Try

        'Dispose of unmanaged graphics resources:
        mWorkingImage.Dispose()
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Renders the same chart into memory and stores the encoded bytes in the page's session under
    ''' SessionVariableName, with the MIME type under the same name plus "Type"; for "Graph1" the
    ''' type goes into "Graph1Type". It needs a Page with session state.
    ''' </summary>
    Public Sub CreateGraphSessionVariable(ByVal SessionVariableName As String)
        ' Collects the encoded image; it is read out with ToArray only after rendering and saving
        ' succeed.
        Dim bytes As New MemoryStream

        Dim LicenseObj As Ralnorix.MachineLicense.ClientLicense
        Dim stat As Ralnorix.MachineLicense.ValidationStatus

        ' Same licence, size and bound checks as CreateGraphFile, in the same order and with the
        ' same exceptions.
        If mLicenseState = LicenseStates.Invalid Then
            LicenseObj = New Ralnorix.MachineLicense.ClientLicense
            LicenseObj.ResourceName = "LineGraph5M10"
            stat = LicenseObj.VerifyLicense(True)
            If LicenseObj.Licensed Then
                mLicenseState = LicenseStates.Valid
            ElseIf LicenseObj.DemoVersion Then
                mLicenseState = LicenseStates.DemoVersion
            Else
                mLicenseState = LicenseStates.Invalid
            End If
        End If

        If mLicenseState = LicenseStates.Invalid Then
            Throw New Exception("Ralnorix LineGraph5M control is not licensed for use.")
        End If

        'Make sure we have a minimum image size
        If mImageWidth < mMinImageWidth Then
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image width must be at least " + mMinImageWidth.ToString)
        End If
        If mImageHeight < mMinImageHeight Then
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image height must be at least " + mMinImageHeight.ToString)
        End If


        'Make sure our bounds are correct
        If mUsesDateXAxis = TriState.True Then
            If Convert.ToDateTime(mLowerXBound) >= Convert.ToDateTime(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        Else
            If Convert.ToDouble(mLowerXBound) >= Convert.ToDouble(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        End If
        If mLowerYBound >= mHigherYBound Then
            Throw New Exception("Higher Y bound must be larger than lower Y bound.")
        End If
        'Create our image and set its properties
        mLabelFont = New Font(FontFamily.GenericSerif, 9, FontStyle.Regular, GraphicsUnit.Point)
        mWorkingImage = New Bitmap(mImageWidth, mImageHeight)
        g = Graphics.FromImage(mWorkingImage)
        g.PageUnit = GraphicsUnit.Pixel
        g.CompositingMode = Drawing2D.CompositingMode.SourceOver
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        If mCaptionFont Is Nothing Then
            'Set default and make any changes appropriate if use our default
            'sets the defaults.
            If mUseProportionalFont Then
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(FontFamily.GenericSansSerif, mFontPixelSize, FontStyle.Regular, GraphicsUnit.Pixel)
            Else
                mCaptionFont = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Pixel)
            End If
        Else
            'set our default so the correct font is selected.
            If mUseProportionalFont Then
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(mCaptionFont.FontFamily, mFontPixelSize, mCaptionFont.Style, GraphicsUnit.Pixel)
            Else
                mCaptionFont = New Font(mCaptionFont.FontFamily, mCaptionFont.Size, mCaptionFont.Style, GraphicsUnit.Pixel)
            End If
        End If


        'Figure out our bounding box and draw the
        'captions that go there without rotating.
        DiscoverImageBounds()
        PositionMajorAxis()
        g.DrawString(mTitleCaption, mCaptionFont, New SolidBrush(mCaptionColor), mTitleLabel.X, mTitleLabel.Y)
        g.DrawString(mXAxisCaption, mCaptionFont, New SolidBrush(mCaptionColor), mImageXAxisPoint.X, mImageXAxisPoint.Y)
        DrawStringRotate(mYAxisCaption, g, mCaptionFont, mYAxisLabel.X, mYAxisLabel.Y)

        'If the license is a demo, back fill the label
        If mLicenseState = LicenseStates.DemoVersion Then
            Dim FillFont As Font
            Dim FillSize As Size
            Dim t As Integer
            'Figure out the largest font that will fit this
            'area.
            Do
                t += 1
                FillFont = New Font("Arial Narrow", t, FontStyle.Bold Or FontStyle.Italic, GraphicsUnit.Point)
                FillSize = g.MeasureString(mDemoText, FillFont).ToSize
            Loop Until FillSize.Width >= mImageWidthAfterOrigin
            Dim FillColor As Color = Color.LightGray
            FillSize = g.MeasureString(mDemoText, mCaptionFont).ToSize
            g.DrawString(mDemoText, FillFont, New SolidBrush(FillColor), mImageOrigin.X, CType(mImageOrigin.Y + mImageHeightAfterOrigin / 2 - FillSize.Height / 2, Single))
        End If

        Select Case mGraphType
            Case GraphTypes.Line
                LineGraphConnecting()
                DrawPoints()
            Case GraphTypes.ScatterPlot
                DrawPoints()
        End Select

        'Now go back to drawing at proper orientation and save image
        Try
            Select Case mImageFormat
                Case ImageFormats.GIF
                    ' The encoder is picked by ImageFormat alone, since there is no file name
                    ' here; GIF is the default because the field starts at zero.
                    mWorkingImage.Save(bytes, Imaging.ImageFormat.Gif)
                Case ImageFormats.PNG
                    mWorkingImage.Save(bytes, Imaging.ImageFormat.Png)
            End Select
        Catch ex As Exception
            'Handle all the disposal issues no matter what.
            mWorkingImage.Dispose()
            g.Dispose()
            Throw New Exception("[trying to save LineGraph5M image file.]", ex)
        End Try

        'Dispose of unmanaged graphics resources:
        mWorkingImage.Dispose()
        g.Dispose()

        ' Session.Add replaces any value already stored under the name, so a repeated call
        ' overwrites the previous chart.
        Page.Session.Add(SessionVariableName, bytes.ToArray)
        ' The type entry follows ImageFormat: PNG gives image/png and every other value image/gif.
        If mImageFormat = ImageFormats.PNG Then
            Page.Session.Add((SessionVariableName & "Type"), "image/png")
        Else
            Page.Session.Add((SessionVariableName & "Type"), "image/gif")
        End If

    End Sub
    ''' <summary>
    ''' Renders the same chart and returns it as a new Bitmap that the caller owns and should
    ''' dispose; no file or session is touched.
    ''' </summary>
    Public Function CreateGraphBitmap() As Bitmap
        'Save the image as a bitmap in memory and return it
        'Check license and set up image
        Dim LicenseObj As Ralnorix.MachineLicense.ClientLicense
        Dim stat As Ralnorix.MachineLicense.ValidationStatus

        ' Same licence, size and bound checks as the other Create methods.
        If mLicenseState = LicenseStates.Invalid Then
            LicenseObj = New Ralnorix.MachineLicense.ClientLicense
            LicenseObj.ResourceName = "LineGraph5M10"
            stat = LicenseObj.VerifyLicense(True)
            If LicenseObj.Licensed Then
                mLicenseState = LicenseStates.Valid
            ElseIf LicenseObj.DemoVersion Then
                mLicenseState = LicenseStates.DemoVersion
            Else
                mLicenseState = LicenseStates.Invalid
            End If
        End If

        If mLicenseState = LicenseStates.Invalid Then
            Throw New Exception("Ralnorix LineGraph5M control is not licensed for use.")
        End If

        'Make sure we have a minimum image size
        If mImageWidth < mMinImageWidth Then
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image width must be at least " + mMinImageWidth.ToString)
        End If
        If mImageHeight < mMinImageHeight Then
            If mWorkingImage IsNot Nothing Then mWorkingImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
            Throw New Exception("The image height must be at least " + mMinImageHeight.ToString)
        End If


        'Make sure our bounds are correct
        If mUsesDateXAxis = TriState.True Then
            If Convert.ToDateTime(mLowerXBound) >= Convert.ToDateTime(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        Else
            If Convert.ToDouble(mLowerXBound) >= Convert.ToDouble(mHigherXBound) Then
                Throw New Exception("Higher X bound must be larger than lower X bound.")
            End If
        End If
        If mLowerYBound >= mHigherYBound Then
            Throw New Exception("Higher Y bound must be larger than lower Y bound.")
        End If
        'Create our image and set its properties
        mLabelFont = New Font(FontFamily.GenericSerif, 9, FontStyle.Regular, GraphicsUnit.Point)
        mWorkingImage = New Bitmap(mImageWidth, mImageHeight)
        g = Graphics.FromImage(mWorkingImage)
        g.PageUnit = GraphicsUnit.Pixel
        g.CompositingMode = Drawing2D.CompositingMode.SourceOver
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        If mCaptionFont Is Nothing Then
            'Set default and make any changes appropriate if use our default
            'sets the defaults.
            If mUseProportionalFont Then
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(FontFamily.GenericSansSerif, mFontPixelSize, FontStyle.Regular, GraphicsUnit.Pixel)
            Else
                mCaptionFont = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Pixel)
            End If
        Else
            'set our default so the correct font is selected.
            If mUseProportionalFont Then
                mFontPixelSize = CType(Math.Min(mImageWidth, mImageHeight) / 15, Integer)
                mCaptionFont = New Font(mCaptionFont.FontFamily, mFontPixelSize, mCaptionFont.Style, GraphicsUnit.Pixel)
            Else
                mCaptionFont = New Font(mCaptionFont.FontFamily, mCaptionFont.Size, mCaptionFont.Style, GraphicsUnit.Pixel)
            End If
        End If


        'Figure out our bounding box and draw the
        'captions that go there without rotating.
        DiscoverImageBounds()
        PositionMajorAxis()
        g.DrawString(mTitleCaption, mCaptionFont, New SolidBrush(mCaptionColor), mTitleLabel.X, mTitleLabel.Y)
        g.DrawString(mXAxisCaption, mCaptionFont, New SolidBrush(mCaptionColor), mImageXAxisPoint.X, mImageXAxisPoint.Y)
        DrawStringRotate(mYAxisCaption, g, mCaptionFont, mYAxisLabel.X, mYAxisLabel.Y)

        'If the license is a demo, back fill the label
        If mLicenseState = LicenseStates.DemoVersion Then
            Dim FillFont As Font
            Dim FillSize As Size
            Dim t As Integer
            'Figure out the largest font that will fit this
            'area.
            Do
                t += 1
                FillFont = New Font("Arial Narrow", t, FontStyle.Bold Or FontStyle.Italic, GraphicsUnit.Point)
                FillSize = g.MeasureString(mDemoText, FillFont).ToSize
            Loop Until FillSize.Width >= mImageWidthAfterOrigin
            Dim FillColor As Color = Color.LightGray
            FillSize = g.MeasureString(mDemoText, mCaptionFont).ToSize
            g.DrawString(mDemoText, FillFont, New SolidBrush(FillColor), mImageOrigin.X, CType(mImageOrigin.Y + mImageHeightAfterOrigin / 2 - FillSize.Height / 2, Single))
        End If

        Select Case mGraphType
            Case GraphTypes.Line
                LineGraphConnecting()
                DrawPoints()
            Case GraphTypes.ScatterPlot
                DrawPoints()
        End Select


        ' The copy is taken before mWorkingImage is disposed, because a disposed bitmap can no
        ' longer be read; only the copy survives this call.
        Dim tempSaveBitmap As Bitmap = New Bitmap(mWorkingImage)

        'Dispose of unmanaged graphics resources:
        mWorkingImage.Dispose()
        g.Dispose()

        Return tempSaveBitmap
    End Function
    ''' <summary>
    ''' Resets properties and clears point data, but the reset values differ from the field start
    ''' values. Bounds become 0 to 100 rather than the extremes, and minor ticks become 8 rather
    ''' than 1. With auto sizing on, later numeric points widen the 0 to 100 range instead of
    ''' replacing it. The axis type is chosen again by the next set; the caption font and the
    ''' caption colour are kept.
    ''' </summary>
    Public Sub Release()
        'Reset the object to its default.
        Dim SetNum As Integer
        ' Only counted sets are cleared. Sets keeps its length, and slots past mNumSets keep
        ' whatever they held.
        For SetNum = 0 To mNumSets - 1
            Sets(SetNum).Points = Nothing
        Next
        mNumSets = 0
        ' Undecided again, so the next set with data chooses the axis type afresh.
        mUsesDateXAxis = TriState.UseDefault
        ' A zero size makes every Create call throw until ImageWidth and ImageHeight are set
        ' again.
        mImageWidth = 0
        mImageHeight = 0
        mXAxisCaption = ""
        mYAxisCaption = ""
        mTitleCaption = ""
        mBackColor = Color.White
        mAxisColor = Color.Black
        mUseProportionalFont = False
        mUseAutoSize = True
        ' Boxed Integer bounds. A numeric set keeps them as a starting range, since IsNumeric is
        ' True for them, while a date set replaces them with DateTime extremes.
        mLowerXBound = 0
        mHigherXBound = 100
        mLowerYBound = 0
        mHigherYBound = 100
        mMajorTicksXAxis = 4
        mMajorTicksYAxis = 4
        mMinorTicksXAxis = 8
        mMinorTicksYAxis = 8
        mImageFormat = ImageFormats.GIF
        mGrid = GridTypes.None
        mPointSize = PointSizes.Small
        mForeColor = Color.White
        ' Indicator lines and areas, the data-binding settings, IndicatorColor, UseBoxAxis and the
        ' cached licence state are not reset either.
        mGraphType = GraphTypes.Line
    End Sub

    'The remaining functions are all supporting graphics functions. Only
    ' the point, and line drawing functions below should be called directly
    ' and then only with the correct parameter types. Simply pass the points
    ' to the have the point functions drawn, passing the point you wish to
    ' start at and the existing plot area image and point coordinates to
    ' have a line drawn between the two'
    Private Sub DiscoverImageBounds()
        'This function figures out how much space our X and Y labels take up
        ' by actually laying out our tick labels and seeing how much room
        ' it takes up, then repeating with the other labels.
        'Figure out how much space our captions take up

        'Figure out how much space our Y labels take up
        Dim xyBuffer As Integer = mAxisBuffer * 2
        ' Computes the plot rectangle. Origin X leaves room for the widest Y tick label and the
        ' rotated Y caption, origin Y leaves room below for the X caption and one row of tick
        ' labels, and the top stays below the title band.
        Dim i, XLabelSpace As Integer
        XLabelSpace = 0
        Dim stepsize, t As Double
        Dim LabelSize, TitleSize As Size
        'Setup our font and our stepsize. Go through and labels
        'pick from numbers 
        'Figure out how much is taken up by our Y labels
        If mMajorTicksYAxis = 0 Then
            ' LabelSize has not been measured yet and is the zero Size, so the origin sits 6
            ' pixels from the left edge.
            mImageOrigin.X = LabelSize.Height + 6
        Else
            stepsize = (mHigherYBound - mLowerYBound)
            ' YAxisLabelDigits gives the rounding digits for the whole Y range; the value 999
            ' means no rounding.
            Dim digits As Integer = YAxisLabelDigits(stepsize)
            For i = 0 To mMajorTicksYAxis - 1
                ' Tick values are spread evenly over the range: 0 to 100 with 4 ticks gives 0,
                ' 33.33…, 66.66… and 100 before rounding. Only their widths matter here; the
                ' widest sets the label column.
                t = mLowerYBound + (mHigherYBound - mLowerYBound) / (mMajorTicksYAxis - 1) * i
                If digits <> 999 Then
                    t = Math.Round(t, digits)
                End If
                LabelSize = g.MeasureString(t.ToString, mLabelFont).ToSize
                XLabelSpace = Math.Max(LabelSize.Width, XLabelSpace)
            Next
            LabelSize = g.MeasureString(mYAxisCaption, mCaptionFont).ToSize
            ' Origin X is the widest Y label plus the caption height (the caption is rotated, so
            ' its height becomes its width on the image) plus 16. With 30-pixel labels and a
            ' 15-pixel caption that is 61.
            mImageOrigin.X = XLabelSpace + LabelSize.Height + (xyBuffer * 2)
        End If


        TitleSize = g.MeasureString(mTitleCaption, mCaptionFont).ToSize
        ' The title sits at the top-left, one xyBuffer (8 pixels) in and 2 pixels down.
        mTitleLabel.X = xyBuffer
        mTitleLabel.Y = 2
        'Label is rotated so height and width switched
        LabelSize = g.MeasureString(mYAxisCaption, mCaptionFont).ToSize
        mYAxisLabel.X = 1
        ' The rotated caption is centred vertically: its text width becomes its height, so half of
        ' it is taken off the midline. A 300-high image with a 100-pixel caption puts it at 100.
        mYAxisLabel.Y = CType(mImageHeight / 2 - LabelSize.Width / 2, Integer)

        'Determine the width of the point numbers
        LabelSize = g.MeasureString(mMajorTicksXAxis.ToString, mLabelFont).ToSize
        ' Plot width takes off half the width of the tick count's text in the label font, the
        ' origin, the padding and a fixed 20 pixels: 400 wide with origin 61 and a 6-pixel count
        ' text leaves 400 - 3 - 61 - 8 - 20 = 308.
        mImageWidthAfterOrigin = CType(mImageWidth - LabelSize.Width / 2 - mImageOrigin.X - xyBuffer - 20, Integer)
        LabelSize = g.MeasureString(mXAxisCaption, mCaptionFont).ToSize

        Dim XTickHeight As Size
        ' "Mg" measures a full label line with ascender and descender, giving the height of the X
        ' tick label row.
        XTickHeight = g.MeasureString("Mg", mLabelFont).ToSize
        ' The X caption is centred on the plot width, measured from the origin rather than the
        ' image edge.
        mImageXAxisPoint.X = CType(mImageWidthAfterOrigin / 2 - LabelSize.Width / 2 + mImageOrigin.X, Integer)
        mImageXAxisPoint.Y = mImageHeight - LabelSize.Height - xyBuffer
        ' Origin Y sits above the X caption, one tick label row and 16 pixels of padding: 300 high
        ' with a 15-pixel caption and 14-pixel labels gives 255.
        mImageOrigin.Y = mImageHeight - LabelSize.Height - XTickHeight.Height - xyBuffer * 2
        ' The expression reduces to title height + 16 - origin Y, a negative number. With a
        ' 15-pixel title and origin 255 it is 31 - 255 = -224, so the plot runs from row 31 down
        ' to row 255.
        mImageHeightAfterOrigin = mImageHeight - (mImageHeight - (TitleSize.Height + xyBuffer * 2)) - mImageOrigin.Y
    End Sub
    ''' <summary>
    ''' Draws every counted set's markers, clipped to the plot area widened by the marker size so
    ''' markers on the edge are not cut.
    ''' </summary>
    Private Sub DrawPoints()
        'Draw the points
        If mImageWidth = 0 Or mImageHeight = 0 Then Exit Sub

        Dim j, i As Integer
        Dim PointSize As Integer
        ' These sizes only widen the clip; AddPoint picks its own marker size, 4 rather than 5 for
        ' Large. The clip's top is origin Y plus the negative plot height, and its height is the
        ' plot height plus the marker size.
        Select Case mPointSize
            Case PointSizes.Small
                PointSize = 2
            Case PointSizes.Medium
                PointSize = 3
            Case PointSizes.Large
                PointSize = 5
        End Select

        'Set a clipping region so we only draw inside the plot area
        g.SetClip(New Rectangle(mImageOrigin.X - PointSize, mImageOrigin.Y + mImageHeightAfterOrigin - PointSize, mImageWidthAfterOrigin + mImageOrigin.X, -mImageHeightAfterOrigin + PointSize))

        'Plot the points
        For i = 0 To mNumSets - 1
            ' Empty, the default of a new SetType, passes this test but matches no case in
            ' AddPoint, so nothing is drawn for it either.
            ' A set that got no points draws nothing.
            If Sets(i).PointStyle <> PointStyles.None And Sets(i).Points IsNot Nothing Then
                ' Each point goes to the date or the numeric AddPoint overload by the axis type.
                ' The set is passed by value, and only its style and colour are read.
                For j = 0 To Sets(i).Points.GetLength(0) - 1
                    If mUsesDateXAxis = TriState.True Then
                        AddPoint(Sets(i).Points(j).ValueDate, Sets(i).Points(j).Value.Y, Sets(i))
                    Else
                        AddPoint(Sets(i).Points(j).Value, Sets(i))
                    End If
                Next
            End If
        Next
        ' Clearing the clip keeps it from limiting any drawing that follows.
        g.ResetClip()
    End Sub
    ''' <summary>
    ''' Draws each counted set's connecting lines in stored order, which Sort has made ascending by
    ''' X. The clip starts one pixel right of the origin's column.
    ''' </summary>
    Private Sub LineGraphConnecting()
        'Draw the points
        If mImageWidth = 0 Or mImageHeight = 0 Then Exit Sub

        Dim j, i As Integer

        'Set a clipping region so we only draw inside the plot area
        g.SetClip(New Rectangle(mImageOrigin.X + 1, mImageOrigin.Y + mImageHeightAfterOrigin, mImageWidthAfterOrigin + mImageOrigin.X, -mImageHeightAfterOrigin))

        'Plot the points
        For i = 0 To mNumSets - 1
            ' Resetting per set keeps the first point of one set from being joined to the last
            ' point of the previous set.
            mFirstLine = True
            ' A set that got no points draws no line.
            If Sets(i).Points Is Nothing Then Continue For
            For j = 0 To Sets(i).Points.GetLength(0) - 1
                If mUsesDateXAxis = TriState.True Then
                    AddPointConnecting(Sets(i).Points(j).ValueDate, Sets(i).Points(j).Value.Y, Sets(i))
                Else
                    AddPointConnecting(Sets(i).Points(j).Value, Sets(i))
                End If
            Next
        Next
        g.ResetClip()
    End Sub
    Private Sub DrawStringRotate(ByVal drawstring As String, ByVal drawGraphics As Graphics, ByVal drawfont As Drawing.Font, ByVal drawX As Integer, ByVal drawY As Integer)
        'This string actually draws a string rotated 90 degrees counterclockwise
        ' instead of having the axis caption drawn normally,
        ' the string is drawn on its own image then rotated and drawn.
        'Don't try this on long strings...it can kill your computer
        If drawstring.Length = 0 Then
            ' An empty string would measure zero wide, and a Bitmap of width 0 cannot be created,
            ' so the method stops first.
            Exit Sub
        End If
        'create a temporary bitmap and graphics area to first measure and
        'draw out test, then move the resulting string.
        Dim StringSize As Size
        ' The 1 by 1 bitmap exists only to give a Graphics for measuring the text with the same
        ' font.
        Dim StringImage As New Bitmap(1, 1)
        Dim StringGraphics As Graphics = Graphics.FromImage(StringImage)
        StringSize = StringGraphics.MeasureString(drawstring, drawfont).ToSize
        StringGraphics.Dispose()
        StringImage.Dispose()
        'tempImage is our image we draw the label on so it can be rotated
        StringImage = New Bitmap(StringSize.Width, StringSize.Height)
        StringGraphics = Graphics.FromImage(StringImage)
        ' A new Bitmap starts transparent, so only the glyphs cover the chart. The text always
        ' uses the caption colour, whatever font is passed.
        Dim CaptionBrush As New SolidBrush(mCaptionColor)
        StringGraphics.DrawString(drawstring, drawfont, CaptionBrush, 0, 0)
        CaptionBrush.Dispose()
        StringGraphics.Dispose()
        ' Rotate270 turns the image 90 degrees counterclockwise, so the text reads bottom to top
        ' and width and height swap. The placed image is the text height wide and the text width
        ' tall, matching DiscoverImageBounds.
        StringImage.RotateFlip(RotateFlipType.Rotate270FlipNone)
        drawGraphics.DrawImage(StringImage, drawX, drawY)
        StringImage.Dispose()
    End Sub
    ''' <summary>
    ''' Maps a numeric point to pixels and draws its marker. Y is first computed upward from the
    ''' image bottom, and every shape turns it into a screen row with mImageHeight - PointYAxis.
    ''' </summary>
    Private Sub AddPoint(ByVal plot As PointF, ByVal PointLine As SetType)
        'This code adds a point to the image based on the point definition
        'and the line and point style.

        'Draw the point in the style set
        Dim PointXAxis As Integer
        Dim PointYAxis As Integer
        ' With bounds 0 to 100, plot width 308 and origin X 61, X = 25 maps to 0.25 × 308 + 61 =
        ' 138, rounded by CType to an Integer.
        PointXAxis = CType(((plot.X - Convert.ToDouble(mLowerXBound)) / (Convert.ToDouble(mHigherXBound) - Convert.ToDouble(mLowerXBound)) * mImageWidthAfterOrigin) + mImageOrigin.X, Integer)
        ' With plot height -224 negated to 224 and origin Y 255 on a 300-high image: Y at the
        ' lower bound gives 45 (row 255), mid-range gives 157 (row 143), and the upper bound gives
        ' 269 (row 31).
        PointYAxis = CType(((plot.Y - mLowerYBound) / (mHigherYBound - mLowerYBound) * -mImageHeightAfterOrigin) + (mImageHeight - mImageOrigin.Y), Integer)
        Dim PointSize As Integer

        ' Marker half-sizes are 2, 3 and 4 pixels; several styles add 1 or 2 to this before
        ' drawing.
        Select Case mPointSize
            Case PointSizes.Small
                PointSize = 2
            Case PointSizes.Medium
                PointSize = 3
            Case PointSizes.Large
                PointSize = 4
        End Select

        Select Case PointLine.PointStyle
            Case PointStyles.None
            Case PointStyles.SinglePixel
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor, 1)
                ' A 1-pixel pen from x to x + 1 on the point's row.
                g.DrawLine(PointColorBrush, PointXAxis, mImageHeight - PointYAxis, PointXAxis + 1, mImageHeight - PointYAxis)
            Case PointStyles.Plus
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor, 1)
                ' Two strokes reaching size pixels each side of the centre, so Small draws a
                ' 5-pixel cross.
                g.DrawLine(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis + PointSize, mImageHeight - PointYAxis)
                g.DrawLine(PointColorBrush, PointXAxis, mImageHeight - (PointYAxis - PointSize), PointXAxis, mImageHeight - (PointYAxis + PointSize))
            Case PointStyles.Circle
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor)
                ' The ellipse box is 1 + 2 × size on each side, starting size pixels up and left,
                ' so Medium draws a 7 by 7 circle.
                g.DrawEllipse(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, 1 + PointSize * 2, 1 + PointSize * 2)
            Case PointStyles.Diamond
                Dim PointColorBrush As Pen
                Dim Diamond As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                ' Diamond vertices sit size + 1 from the centre: left, below, right, above, then
                ' back to left.
                PointSize = PointSize + 1
                Diamond.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis)
                Diamond.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis)
                g.DrawPath(PointColorBrush, Diamond)
            Case PointStyles.Square
                Dim PointColorBrush As Pen
                Dim Square As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                ' Square corners sit size pixels from the centre on both axes, traced clockwise
                ' from top-left.
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.DrawPath(PointColorBrush, Square)
            Case PointStyles.Pyramid
                Dim PointColorBrush As Pen
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                ' The base runs along the row size pixels below the centre and the apex is size
                ' pixels above, so this triangle points up; Triangle below is its mirror and
                ' points down.
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                g.DrawPath(PointColorBrush, Triangle)
            Case PointStyles.Triangle
                Dim PointColorBrush As Pen
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.DrawPath(PointColorBrush, Triangle)
            Case PointStyles.CircleF
                Dim PointColorBrush As SolidBrush
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                ' Filled styles add 1 to the size, 2 for DiamondF, so a filled marker is a little
                ' larger than its outline form.
                g.FillEllipse(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, 1 + PointSize * 2, 1 + PointSize * 2)
            Case PointStyles.DiamondF
                Dim PointColorBrush As SolidBrush
                Dim Diamond As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 2
                Diamond.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis)
                Diamond.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis)
                g.FillPath(PointColorBrush, Diamond)
            Case PointStyles.SquareF
                Dim PointColorBrush As SolidBrush
                Dim Square As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.FillPath(PointColorBrush, Square)
            Case PointStyles.PyramidF
                Dim PointColorBrush As SolidBrush
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                g.FillPath(PointColorBrush, Triangle)
            Case PointStyles.TriangleF
                Dim PointColorBrush As SolidBrush
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.FillPath(PointColorBrush, Triangle)
        End Select
    End Sub
    ''' <summary>
    ''' Maps the point as AddPoint does but draws only the line from the previous point; the first
    ''' point of a set is only remembered. mPrevPoint keeps the upward Y, so both ends are flipped
    ''' with mImageHeight minus Y.
    ''' </summary>
    Private Sub AddPointConnecting(ByVal plot As PointF, ByVal PointLine As SetType)
        'This code adds a point to the image based on the point definition
        'and the line and point style, plus it connects the line to the previous line

        'Draw the point in the style set
        Dim PointXAxis As Integer
        Dim PointYAxis As Integer
        PointXAxis = CType(((plot.X - Convert.ToDouble(mLowerXBound)) / (Convert.ToDouble(mHigherXBound) - Convert.ToDouble(mLowerXBound)) * mImageWidthAfterOrigin) + mImageOrigin.X, Integer)
        PointYAxis = CType(((plot.Y - mLowerYBound) / (mHigherYBound - mLowerYBound) * -mImageHeightAfterOrigin) + (mImageHeight - mImageOrigin.Y), Integer)
        If mFirstLine Then
            mFirstLine = False
            mPrevPoint.X = PointXAxis
            mPrevPoint.Y = PointYAxis
        Else
            'Add the line.
            Dim LineColorBrush As Pen = New Pen(PointLine.LineColor, 1)
            g.DrawLine(LineColorBrush, mPrevPoint.X, mImageHeight - mPrevPoint.Y, PointXAxis, mImageHeight - PointYAxis)
            LineColorBrush.Dispose()
            mPrevPoint.X = PointXAxis
            mPrevPoint.Y = PointYAxis
        End If
    End Sub
    ''' <summary>
    ''' Same drawing as the numeric AddPoint; only X differs, placed by ticks between the DateTime
    ''' bounds.
    ''' </summary>
    Private Sub AddPoint(ByVal plot As DateTime, ByVal plotY As Double, ByVal PointLine As SetType)
        'This code adds a point to the image based on the point definition
        'and the line and point style - this one is for dates
        'Draw the point in the style set
        Dim PointXAxis As Integer
        Dim PointYAxis As Integer
        Dim tixpoint As Double = plot.Ticks - Convert.ToDateTime(mLowerXBound).Ticks
        ' A 10-day range with the point 5 days after the lower bound, plot width 308 and origin
        ' 61, lands at 0.5 × 308 + 61 = 215.
        PointXAxis = CType(tixpoint / (Convert.ToDateTime(mHigherXBound).Ticks - Convert.ToDateTime(mLowerXBound).Ticks) * mImageWidthAfterOrigin + mImageOrigin.X, Integer)
        PointYAxis = CType(((plotY - mLowerYBound) / (mHigherYBound - mLowerYBound) * -mImageHeightAfterOrigin) + (mImageHeight - mImageOrigin.Y), Integer)
        Dim PointSize As Integer

        Select Case mPointSize
            Case PointSizes.Small
                PointSize = 2
            Case PointSizes.Medium
                PointSize = 3
            Case PointSizes.Large
                PointSize = 4
        End Select

        ' The marker cases below match those of the numeric overload, sizes included.
        Select Case PointLine.PointStyle
            Case PointStyles.None
            Case PointStyles.SinglePixel
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor, 1)
                g.DrawLine(PointColorBrush, PointXAxis, mImageHeight - PointYAxis, PointXAxis + 1, mImageHeight - PointYAxis)
            Case PointStyles.Plus
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor, 1)
                g.DrawLine(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis + PointSize, mImageHeight - PointYAxis)
                g.DrawLine(PointColorBrush, PointXAxis, mImageHeight - (PointYAxis - PointSize), PointXAxis, mImageHeight - (PointYAxis + PointSize))
            Case PointStyles.Circle
                Dim PointColorBrush As Pen = New Pen(PointLine.PointColor)
                g.DrawEllipse(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, 1 + PointSize * 2, 1 + PointSize * 2)
            Case PointStyles.Diamond
                Dim PointColorBrush As Pen
                Dim Diamond As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                PointSize = PointSize + 1
                Diamond.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis)
                Diamond.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis)
                g.DrawPath(PointColorBrush, Diamond)
            Case PointStyles.Square
                Dim PointColorBrush As Pen
                Dim Square As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.DrawPath(PointColorBrush, Square)
            Case PointStyles.Pyramid
                Dim PointColorBrush As Pen
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                g.DrawPath(PointColorBrush, Triangle)
            Case PointStyles.Triangle
                Dim PointColorBrush As Pen
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New Pen(PointLine.PointColor)
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.DrawPath(PointColorBrush, Triangle)
            Case PointStyles.CircleF
                Dim PointColorBrush As SolidBrush
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                g.FillEllipse(PointColorBrush, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, 1 + PointSize * 2, 1 + PointSize * 2)
            Case PointStyles.DiamondF
                Dim PointColorBrush As SolidBrush
                Dim Diamond As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 2
                Diamond.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis)
                Diamond.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Diamond.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis)
                g.FillPath(PointColorBrush, Diamond)
            Case PointStyles.SquareF
                Dim PointColorBrush As SolidBrush
                Dim Square As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                Square.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.FillPath(PointColorBrush, Square)
            Case PointStyles.PyramidF
                Dim PointColorBrush As SolidBrush
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis + PointSize, PointXAxis, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis - PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis + PointSize)
                g.FillPath(PointColorBrush, Triangle)
            Case PointStyles.TriangleF
                Dim PointColorBrush As SolidBrush
                Dim Triangle As New Drawing2D.GraphicsPath
                PointColorBrush = New SolidBrush(PointLine.PointColor)
                PointSize = PointSize + 1
                Triangle.AddLine(PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize)
                Triangle.AddLine(PointXAxis + PointSize, mImageHeight - PointYAxis - PointSize, PointXAxis, mImageHeight - PointYAxis + PointSize)
                Triangle.AddLine(PointXAxis, mImageHeight - PointYAxis + PointSize, PointXAxis - PointSize, mImageHeight - PointYAxis - PointSize)
                g.FillPath(PointColorBrush, Triangle)
        End Select
    End Sub
    ''' <summary>
    ''' Date counterpart of AddPointConnecting, sharing mFirstLine and mPrevPoint with it, so
    ''' LineGraphConnecting resets them the same way for both.
    ''' </summary>
    Private Sub AddPointConnecting(ByVal plot As DateTime, ByVal plotY As Double, ByVal PointLine As SetType)
        'This code adds a point to the image based on the point 
        'definition and the line and point style - use this function
        'for dates
        'Draw the point in the style set
        Dim PointXAxis As Integer
        Dim PointYAxis As Integer
        Dim tixpoint As Double = plot.Ticks - Convert.ToDateTime(mLowerXBound).Ticks
        PointXAxis = CType(tixpoint / (Convert.ToDateTime(mHigherXBound).Ticks - Convert.ToDateTime(mLowerXBound).Ticks) * mImageWidthAfterOrigin + mImageOrigin.X, Integer)
        PointYAxis = CType(((plotY - mLowerYBound) / (mHigherYBound - mLowerYBound) * -mImageHeightAfterOrigin) + (mImageHeight - mImageOrigin.Y), Integer)

        If mFirstLine Then
            mFirstLine = False
            mPrevPoint.X = PointXAxis
            mPrevPoint.Y = PointYAxis
        Else
            'Add the line.
            Dim LineColorBrush As Pen = New Pen(PointLine.LineColor, 1)
            g.DrawLine(LineColorBrush, mPrevPoint.X, mImageHeight - mPrevPoint.Y, PointXAxis, mImageHeight - PointYAxis)
            LineColorBrush.Dispose()
            mPrevPoint.X = PointXAxis
            mPrevPoint.Y = PointYAxis
        End If
    End Sub
    ''' <summary>
    ''' Draws numeric X tick labels on one row 2 × MaxLabelHeight below the origin. It tries all
    ''' labels with fine rounding, then all labels with coarser rounding, then sparser strides,
    ''' drawing the first layout whose neighbouring labels do not overlap.
    ''' </summary>
    Private Sub DrawXAxisLabelsNumeric(ByVal MaxLabelHeight As Integer)
        'Get our ticks done on the numeric X axis
        Dim i, j As Integer
        Dim RectOverlap As Boolean = False
        Dim PointXAxis As New Point
        Dim AxisStep, TickStep As Double
        Dim LabelRect, BoundsRect As New Rectangle
        Dim LabelBrush As SolidBrush = New SolidBrush(mAxisColor)
        Dim LabelSize As SizeF
        Dim MaxLimit As Double = Convert.ToDouble(mHigherXBound)
        Dim MinLimit As Double = Convert.ToDouble(mLowerXBound)
        If mLowerXBound.GetType Is GetType(DateTime) Then
            Exit Sub
        Else
            'Step down if our labels are too big to fit on the plot area
            PointXAxis.Y = mImageOrigin.Y + MaxLabelHeight * 2

            AxisStep = MaxLimit - MinLimit
            Dim digits As Integer
            ' First-attempt rounding digits: above 1000 none, above 100 two, above 10 four, above
            ' 1 six, above 0.1 seven, else nine. A range of 50 with 4 ticks gives labels 0,
            ' 16.6667, 33.3333 and 50.
            If AxisStep > 10 ^ 3 Then
                digits = 0
            ElseIf AxisStep > 10 ^ 2 Then
                digits = 2
            ElseIf AxisStep > 10 ^ 1 Then
                digits = 4
            ElseIf AxisStep > 10 ^ 0 Then
                digits = 6
            ElseIf AxisStep > 10 ^ -1 Then
                digits = 7
            Else
                digits = 9
            End If
            ' TickStep is the value between ticks and XTickSpacing the pixels between them, for
            ' evenly spaced ticks that include both ends.
            TickStep = AxisStep / (mMajorTicksXAxis - 1)
            Dim XTickSpacing As Double = mImageWidthAfterOrigin / (mMajorTicksXAxis - 1)

            For i = 0 To mMajorTicksXAxis - 1
                Dim XTick As Integer = CType(mImageOrigin.X + (XTickSpacing * (i)), Integer)
                Dim TickValue As Double = (MinLimit + (TickStep * i))
                LabelSize = g.MeasureString(Math.Round(TickValue, digits).ToString, mLabelFont)
                Dim AxisLabelSize As Size = LabelSize.ToSize
                PointXAxis.X = CType(XTick - AxisLabelSize.Width / 2, Integer)
                ' Each label's box is compared only with the box before it, which is enough on one
                ' row where the labels move steadily right.
                If i = 0 Then
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                Else
                    'Check to see if we will bang into each other
                    LabelRect = BoundsRect
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                    RectOverlap = BoundsRect.IntersectsWith(LabelRect)
                End If
                If RectOverlap Then Exit For
            Next

            ' If no neighbours overlap, every label is drawn with these digits and the method
            ' stops.
            If Not RectOverlap Then
                'If we can show all our labels, do so now, then exit
                For i = 0 To mMajorTicksXAxis - 1
                    Dim XTick As Integer = CType(mImageOrigin.X + (XTickSpacing * (i)), Integer)
                    Dim TickValue As Double = (MinLimit + (TickStep * i))
                    LabelSize = g.MeasureString(Math.Round(TickValue, digits).ToString, mLabelFont)
                    Dim AxisLabelSize As Size = LabelSize.ToSize
                    g.DrawString(((Math.Round(TickValue, digits)).ToString), mLabelFont, LabelBrush, CType(XTick - AxisLabelSize.Width / 2, Single), CType(PointXAxis.Y, Single))
                Next
                Exit Sub
            End If

            'Make sure we aren't whiting ourselves....
            If AxisStep > 10 ^ 2 Then
                digits = 0
            ElseIf AxisStep > 10 ^ 1 Then
                digits = 2
            ElseIf AxisStep > 10 ^ 0 Then
                digits = 3
            ElseIf AxisStep > 10 ^ -1 Then
                digits = 4
            Else
                digits = 5
            End If

            'Try without even numbers until we get down to one
            RectOverlap = False
            For i = 0 To mMajorTicksXAxis - 1
                Dim XTick As Integer = CType(mImageOrigin.X + (XTickSpacing * (i)), Integer)
                Dim TickValue As Double = (MinLimit + (TickStep * i))
                TickValue = Math.Round(TickValue, digits)
                LabelSize = g.MeasureString(TickValue.ToString, mLabelFont)
                Dim AxisLabelSize As Size = LabelSize.ToSize
                PointXAxis.X = CType(XTick - AxisLabelSize.Width / 2, Integer)
                If i = 0 Then
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                Else
                    'Check to see if we will bang into each other
                    LabelRect = BoundsRect
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                    RectOverlap = BoundsRect.IntersectsWith(LabelRect)
                End If
                If RectOverlap Then Exit For
            Next

            If Not RectOverlap Then
                'If we can show all our labels, do so now, then exit
                For i = 0 To mMajorTicksXAxis - 1
                    Dim XTick As Integer = CType(mImageOrigin.X + (XTickSpacing * (i)), Integer)
                    Dim TickValue As Double = (MinLimit + (TickStep * i))
                    TickValue = Math.Round(TickValue, digits)
                    LabelSize = g.MeasureString(TickValue.ToString, mLabelFont)
                    Dim AxisLabelSize As Size = LabelSize.ToSize
                    g.DrawString(TickValue.ToString, mLabelFont, LabelBrush, CType(XTick - AxisLabelSize.Width / 2, Integer), CType(PointXAxis.Y, Single))
                Next
                Exit Sub
            End If

            RectOverlap = False

            'Now try every other one, then 1 out of 8, etc.
            For i = 1 To CType(Math.Ceiling(Math.Sqrt(mMajorTicksXAxis)), Integer)
                For j = 0 To mMajorTicksXAxis - 1 Step i
                    Dim XTick As Integer = CType(mImageOrigin.X + (XTickSpacing * (j)), Integer)
                    Dim TickValue As Double = (MinLimit + (TickStep * j))
                    TickValue = Math.Round(TickValue, digits)
                    LabelSize = g.MeasureString(TickValue.ToString, mLabelFont)
                    Dim AxisLabelSize As Size = LabelSize.ToSize
                    PointXAxis.X = CType(XTick - AxisLabelSize.Width / 2, Integer)
                    RectOverlap = False
                    If j = 0 Then
                        BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                    Else
                        'Check to see if we will bang into each other
                        LabelRect = BoundsRect
                        BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                        RectOverlap = BoundsRect.IntersectsWith(LabelRect)
                    End If
                    If RectOverlap Then Exit For
                Next
                'When this is false, we are safe
                If Not RectOverlap Then Exit For
            Next

            If Not RectOverlap Then
                'If we can show all our labels, do so now, then exit
                Dim StartStep, EndStep, IncrementStep, XTick As Integer
                Dim TickValue As Double
                ' Labels are drawn every 2^(i - 1) ticks from tick 0, i being the stride the loop
                ' above stopped at; with i = 2 that is every 2nd tick.
                IncrementStep = Convert.ToInt32(Math.Pow(2, i - 1))
                StartStep = 0
                EndStep = mMajorTicksXAxis - 1
                For j = StartStep To EndStep Step IncrementStep
                    XTick = CType(mImageOrigin.X + (XTickSpacing * (j)), Integer)
                    TickValue = (MinLimit + (TickStep * j))
                    TickValue = Math.Round(TickValue, digits)
                    LabelSize = g.MeasureString(TickValue.ToString, mLabelFont)
                    Dim AxisLabelSize As Size = LabelSize.ToSize
                    g.DrawString(TickValue.ToString, mLabelFont, LabelBrush, CType(XTick - AxisLabelSize.Width / 2, Integer), CType(PointXAxis.Y, Single))
                Next
                Exit Sub
            End If

        End If
    End Sub
    ''' <summary>
    ''' Chooses the label format from the whole X range, not from the tick step, so all labels on
    ''' one axis share one format.
    ''' </summary>
    Private Function XAxisDateLabelText(ByVal LabelDate As DateTime) As String
        'Build the text of a date label on the X axis
        'We don't draw them...we return the string.
        Dim LabelText As String
        Dim TimeLimit As TimeSpan = Convert.ToDateTime(mHigherXBound).Subtract(Convert.ToDateTime(mLowerXBound))
        ' TimeSpan.Days counts whole days, so a 2.9-day range counts as 2 and gets the time-only
        ' form. Above 1000 days shows the year, above 365 a short month and two-digit year after
        ' an apostrophe, above 31 month and day, above 2 weekday and hour.
        If TimeLimit.Days > 1000 Then
            LabelText = LabelDate.ToString("yyyy")
        ElseIf TimeLimit.Days > 365 Then
            LabelText = LabelDate.ToString("MMM ""'""yy")
        ElseIf TimeLimit.Days > 31 Then
            LabelText = LabelDate.ToString("MMM d")
        ElseIf TimeLimit.Days > 2 Then
            ' The am/pm designator is lowercased; month and day names follow the current culture.
            LabelText = LabelDate.ToString("ddd ") & LabelDate.ToString("htt").ToLower
        Else
            LabelText = LabelDate.ToString("h:mmtt").ToLower
        End If
        Return LabelText
    End Function
    ''' <summary>
    ''' Date counterpart of the numeric labeller: the same row and overlap tests with text from
    ''' XAxisDateLabelText, but no rounding pass, and nothing drawn unless the lower bound is a
    ''' DateTime.
    ''' </summary>
    Private Sub DrawXAxisLabelsDate(ByVal MaxLabelHeight As Integer)
        'Get our ticks done on the X axis
        Dim i, j As Integer
        Dim RectOverlap As Boolean = False
        Dim PointXAxis As New Point
        Dim AxisStep As Long
        Dim MinLimit As Long
        Dim BoundsRect, LabelRect As New Rectangle
        Dim LabelBrush As SolidBrush = New SolidBrush(mAxisColor)
        Dim LabelSize As SizeF

        If Not mLowerXBound.GetType Is GetType(DateTime) Then
            Exit Sub
        End If
        'Step down if our labels are too big to fit on the plot area
        PointXAxis.Y = mImageOrigin.Y + MaxLabelHeight * 2

        AxisStep = Convert.ToDateTime(mHigherXBound).Ticks - Convert.ToDateTime(mLowerXBound).Ticks
        MinLimit = Convert.ToDateTime(mLowerXBound).Ticks
        ' The pixel spacing is rounded to an Integer once, so 301 pixels over 4 ticks gives 100
        ' per step. The value step stays a Double count of ticks and is converted to Long per
        ' label.
        Dim XTickSpacing As Integer = CType(mImageWidthAfterOrigin / (mMajorTicksXAxis - 1), Integer)
        Dim dblXstep As Double = AxisStep / (mMajorTicksXAxis - 1)


        For i = 0 To mMajorTicksXAxis - 1
            Dim XTick As Integer = mImageOrigin.X + (XTickSpacing * (i))
            Dim TickValue As New Date(CType(MinLimit + (dblXstep * i), Long))
            LabelSize = g.MeasureString(XAxisDateLabelText(TickValue), mLabelFont)
            Dim AxisLabelSize As Size = LabelSize.ToSize
            PointXAxis.X = CType(XTick - AxisLabelSize.Width / 2, Integer)

            If i = 0 Then
                BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
            Else
                'Check to see if we will bang into each other
                LabelRect = BoundsRect
                BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                RectOverlap = BoundsRect.IntersectsWith(LabelRect)
            End If
            If RectOverlap Then Exit For
        Next
        If Not RectOverlap Then
            'If we can show all our labels, do so now, then exit
            For i = 0 To mMajorTicksXAxis - 1
                Dim XTick As Integer = mImageOrigin.X + (XTickSpacing * (i))
                Dim TickValue As New Date(CType(MinLimit + (dblXstep * i), Long))
                LabelSize = g.MeasureString(XAxisDateLabelText(TickValue), mLabelFont)
                Dim AxisLabelSize As Size = LabelSize.ToSize
                g.DrawString(XAxisDateLabelText(TickValue), mLabelFont, LabelBrush, CType(XTick - AxisLabelSize.Width / 2, Integer), CType(PointXAxis.Y, Single))
            Next
            Exit Sub
        End If

        'Now try every other one, then 1 out of 4, etc.
        RectOverlap = False
        ' Stride search as in the numeric labeller; if every stride overlaps, the axis is left
        ' unlabelled.
        For i = 1 To CType(Math.Ceiling(Math.Sqrt(mMajorTicksXAxis)), Integer)
            For j = 0 To mMajorTicksXAxis - 1 Step i
                Dim XTick As Integer = mImageOrigin.X + (XTickSpacing * (j))
                Dim TickValue As New Date(CType(MinLimit + (dblXstep * j), Long))
                LabelSize = g.MeasureString(XAxisDateLabelText(TickValue), mLabelFont)
                Dim AxisLabelSize As Size = LabelSize.ToSize
                PointXAxis.X = CType(XTick - AxisLabelSize.Width / 2, Integer)
                RectOverlap = False
                If j = 0 Then
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                Else
                    'Check to see if we will bang into each other
                    LabelRect = BoundsRect
                    BoundsRect = New Rectangle(PointXAxis.X, PointXAxis.Y, AxisLabelSize.Width, AxisLabelSize.Height)
                    RectOverlap = BoundsRect.IntersectsWith(LabelRect)
                End If
                If RectOverlap Then Exit For
            Next
            'When this is false, we are safe
            If Not RectOverlap Then Exit For
        Next


        If Not RectOverlap Then
            'If we can show all our labels, do so now, then exit
            Dim StartStep, EndStep, IncrementStep As Integer
            ' Drawn every 2^(i - 1) ticks from tick 0, as in the numeric labeller.
            IncrementStep = Convert.ToInt32(Math.Pow(2, i - 1))
            StartStep = 0
            EndStep = mMajorTicksXAxis - 1
            For j = StartStep To EndStep Step IncrementStep
                Dim XTick As Integer = mImageOrigin.X + (XTickSpacing * (j))
                Dim TickValue As New Date(CType(MinLimit + (dblXstep * j), Long))
                LabelSize = g.MeasureString(XAxisDateLabelText(TickValue), mLabelFont)
                Dim AxisLabelSize As Size = LabelSize.ToSize
                g.DrawString(XAxisDateLabelText(TickValue), mLabelFont, LabelBrush, CType(XTick - AxisLabelSize.Width / 2, Integer), CType(PointXAxis.Y, Single))
            Next
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Orders a set's points by X, or by ticks for dates, using Array.Sort with a key array.
    ''' SortSet is a copy of the structure, but its Points array is shared with Sets, so the sort is
    ''' seen by the caller. Array.Sort is unstable, so points with equal X may change order. A set
    ''' that got no points, such as a date set of strings or an empty table, is left as it is.
    ''' </summary>
    Private Sub Sort(ByVal SortSet As SetType)
        'Sort the points simply by the XAxis
        Dim i, NumPoints As Integer
        If SortSet.Points Is Nothing Then Exit Sub
        If mUsesDateXAxis = TriState.True Then
            Dim XAxis(0) As Long
            ' The key array holds X as Long ticks for dates, one entry per point in the same
            ' order, so keys and points stay paired while sorting.
            ReDim XAxis(SortSet.Points.Length - 1)
            NumPoints = SortSet.Points.Length
            For i = 0 To NumPoints - 1
                XAxis(i) = SortSet.Points(i).ValueDate.Ticks
            Next
            For i = 0 To NumPoints - 1
                Array.Sort(XAxis, SortSet.Points)
            Next
        Else
            Dim XAxis(0) As Double
            ' For numeric sets the key is the stored Single X widened to Double.
            ReDim XAxis(SortSet.Points.Length - 1)
            NumPoints = SortSet.Points.Length
            For i = 0 To NumPoints - 1
                XAxis(i) = SortSet.Points(i).Value.X
            Next
            For i = 0 To NumPoints - 1
                Array.Sort(XAxis, SortSet.Points)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Appends one numeric point to set SetNum and, with autosize on, widens the shared bounds to
    ''' include it. X and Y are stored as Single, so a Double such as 0.1 keeps only Single
    ''' precision.
    ''' </summary>
    Private Sub AddPoint(ByVal SetNum As Integer, ByVal X As Double, ByVal Y As Double)
        Dim SetUpper As Integer
        Dim NewPoint As New SetPoint
        Dim FirstPointSet(0) As SetPoint
        NewPoint.Value = New PointF(Convert.ToSingle(X), Convert.ToSingle(Y))
        NewPoint.ValueIsDate = False
        If Sets(SetNum).Points Is Nothing Then
            ' The first point gets a fresh 1-element array; later points grow the array by one
            ' with ReDim Preserve, which copies it each time. Either way SetUpper ends as the new
            ' length and the point goes in its last slot.
            Sets(SetNum).Points = FirstPointSet
            SetUpper = Sets(SetNum).Points.GetLength(0)
        Else
            SetUpper = Sets(SetNum).Points.GetLength(0)
            ReDim Preserve Sets(SetNum).Points(SetUpper)
            SetUpper = Sets(SetNum).Points.GetLength(0)
        End If
        Sets(SetNum).Points(SetUpper - 1) = NewPoint
        'will help us to automatically scale
        'Set our maximums and minimums if we are using automatic
        If mUseAutoSize Then
            ' The X bounds become boxed Singles. Convert.ToSingle turns the starting
            ' Double.MaxValue and MinValue into infinities, so a first point at X = 3 sets both
            ' bounds to 3 and a second at 7 raises the upper bound to 7.
            mLowerXBound = Math.Min(NewPoint.Value.X, Convert.ToSingle(mLowerXBound))
            mHigherXBound = Math.Max(NewPoint.Value.X, Convert.ToSingle(mHigherXBound))
            ' Y bounds stay Double; Math.Min and Math.Max widen the Single Y to Double.
            mLowerYBound = Math.Min(NewPoint.Value.Y, mLowerYBound)
            mHigherYBound = Math.Max(NewPoint.Value.Y, mHigherYBound)
        End If
    End Sub
    ''' <summary>
    ''' Date version: Value.X is left 0 and the X goes into ValueDate, and autosized X bounds become
    ''' the DateTime with the smaller or larger tick count.
    ''' </summary>
    Private Sub AddPoint(ByVal SetNum As Integer, ByVal DtX As DateTime, ByVal Y As Double)
        Dim SetUpper As Integer
        Dim NewPoint As New SetPoint
        Dim FirstPointSet(0) As SetPoint
        NewPoint.Value = New PointF(0, Convert.ToSingle(Y))
        NewPoint.ValueDate = DtX
        NewPoint.ValueIsDate = True
        If Sets(SetNum).Points Is Nothing Then
            Sets(SetNum).Points = FirstPointSet
            SetUpper = Sets(SetNum).Points.GetLength(0)
        Else
            SetUpper = Sets(SetNum).Points.GetLength(0)
            ReDim Preserve Sets(SetNum).Points(SetUpper)
            SetUpper = Sets(SetNum).Points.GetLength(0)
        End If

        Sets(SetNum).Points(SetUpper - 1) = NewPoint

        'Set our maximums and minimums if we are using automatic bounds
        If mUseAutoSize Then
            ' The date-axis detection leaves DateTime values in the X bounds, so
            ' Convert.ToDateTime reads them back; starting from DateTime.MaxValue and MinValue,
            ' the first point sets both bounds.
            mLowerXBound = New DateTime(Math.Min(DtX.Ticks, Convert.ToDateTime(mLowerXBound).Ticks))
            mHigherXBound = New DateTime(Math.Max(DtX.Ticks, Convert.ToDateTime(mHigherXBound).Ticks))
            mLowerYBound = Math.Min(NewPoint.Value.Y, mLowerYBound)
            mHigherYBound = Math.Max(NewPoint.Value.Y, mHigherYBound)
        End If
    End Sub
    ''' <summary>
    ''' Drops one set's points without changing mNumSets or the bounds.
    ''' </summary>
    Private Sub ClearPoints(ByVal SetNum As Integer)
        'Clear a particular set
        Sets(SetNum).Points = Nothing
    End Sub
    ''' <summary>
    ''' Drops the points of every slot in Sets, counted or not, but leaves mNumSets, the axis type
    ''' and the bounds as they are. Sets added afterwards still go in after the old count, and
    ''' autosized bounds still include the old extremes.
    ''' </summary>
    Public Sub ClearPoints()
        'clear all point sets
        Dim setnum As Integer
        For setnum = 0 To Sets.GetLength(0) - 1
            Sets(setnum).Points = Nothing
        Next
    End Sub
End Class
