Option Explicit On
Option Strict On

Partial Public Class LineGraph
    ''' <summary>
    ''' Draws everything that lies under the captions and the points: the back colour, the plot
    ''' area in ForeColor, indicator areas and lines, the grid, the axes with their major and minor
    ''' ticks, and the tick labels. DiscoverImageBounds must run first. With the 400 by 300 image of
    ''' its comments the plot spans columns 60 to 368 and rows 30 to 250.
    ''' </summary>
    Private Sub PositionMajorAxis()
        Dim i, j As Integer
        Dim PlotTop As Integer = mImageOrigin.Y + mImageHeightAfterOrigin
        Dim PlotRight As Integer = mImageOrigin.X + mImageWidthAfterOrigin
        Dim AxisPen As Pen = New Pen(mAxisColor, 1)
        Dim GridPen As Pen = New Pen(mAxisColor, 1)
        GridPen.DashStyle = Drawing2D.DashStyle.Dot

        'Fill the image, then the plot area from row 30 down to the origin row 250
        g.FillRectangle(New SolidBrush(mBackColor), 0, 0, mImageWidth, mImageHeight)
        g.FillRectangle(New SolidBrush(mForeColor), mImageOrigin.X, PlotTop, mImageWidthAfterOrigin, -mImageHeightAfterOrigin)

        'Indicators are clipped to the plot area, so values outside the Y bounds draw nothing
        g.SetClip(New Rectangle(mImageOrigin.X, PlotTop, mImageWidthAfterOrigin + 1, -mImageHeightAfterOrigin + 1))
        For i = 0 To mIndicatorAreas.GetLength(0) - 1
            Dim StartRow As Integer = YAxisRow(mIndicatorAreas(i).Start)
            Dim FinishRow As Integer = YAxisRow(mIndicatorAreas(i).Finish)
            g.FillRectangle(New SolidBrush(mIndicatorColor), mImageOrigin.X, Math.Min(StartRow, FinishRow), mImageWidthAfterOrigin, Math.Abs(FinishRow - StartRow))
        Next
        For i = 0 To mIndicatorLines.GetLength(0) - 1
            Dim LineRow As Integer = YAxisRow(mIndicatorLines(i))
            g.DrawLine(New Pen(mIndicatorColor, 1), mImageOrigin.X, LineRow, PlotRight, LineRow)
        Next
        g.ResetClip()

        ' X ticks use the pixel step of the X label routines: 308 / 3 = 102.67 with 4 ticks gives
        ' columns 60, 163, 265 and 368. Ticks hang mAxisBuffer below the origin row.
        Dim XStep As Double = mImageWidthAfterOrigin / (mMajorTicksXAxis - 1)
        For i = 0 To mMajorTicksXAxis - 1
            Dim XTick As Integer = CType(mImageOrigin.X + (XStep * i), Integer)
            If mGrid = GridTypes.Vertical Or mGrid = GridTypes.Both Then
                g.DrawLine(GridPen, XTick, PlotTop, XTick, mImageOrigin.Y)
            End If
            g.DrawLine(AxisPen, XTick, mImageOrigin.Y, XTick, mImageOrigin.Y + mAxisBuffer)
            'Minor ticks, half as long, split the gap to the next major tick evenly
            If i < mMajorTicksXAxis - 1 Then
                For j = 1 To mMinorTicksXAxis
                    Dim XMinor As Integer = CType(mImageOrigin.X + XStep * (i + j / (mMinorTicksXAxis + 1)), Integer)
                    g.DrawLine(AxisPen, XMinor, mImageOrigin.Y, XMinor, mImageOrigin.Y + mAxisBuffer \ 2)
                Next
            End If
        Next

        ' Y ticks sit on the rows AddPoint gives their values: 4 ticks on a plot 220 high land on
        ' rows 250, 177, 103 and 30. They reach mAxisBuffer left of the Y axis.
        Dim YStep As Double = (mHigherYBound - mLowerYBound) / (mMajorTicksYAxis - 1)
        Dim digits As Integer = YAxisLabelDigits(mHigherYBound - mLowerYBound)
        Dim LabelBrush As SolidBrush = New SolidBrush(mAxisColor)
        For i = 0 To mMajorTicksYAxis - 1
            Dim YValue As Double = mLowerYBound + YStep * i
            Dim YTick As Integer = YAxisRow(YValue)
            If mGrid = GridTypes.Horizontal Or mGrid = GridTypes.Both Then
                g.DrawLine(GridPen, mImageOrigin.X, YTick, PlotRight, YTick)
            End If
            g.DrawLine(AxisPen, mImageOrigin.X - mAxisBuffer, YTick, mImageOrigin.X, YTick)
            If i < mMajorTicksYAxis - 1 Then
                For j = 1 To mMinorTicksYAxis
                    Dim YMinor As Integer = YAxisRow(YValue + YStep * j / (mMinorTicksYAxis + 1))
                    g.DrawLine(AxisPen, mImageOrigin.X - mAxisBuffer \ 2, YMinor, mImageOrigin.X, YMinor)
                Next
            End If
            ' Rounded as DiscoverImageBounds measured them, and right-aligned xyBuffer left of
            ' the axis: the widest label, 30, starts at column 60 - 8 - 30 = 22.
            If digits <> 999 Then
                YValue = Math.Round(YValue, digits)
            End If
            Dim LabelSize As Size = g.MeasureString(YValue.ToString, mLabelFont).ToSize
            g.DrawString(YValue.ToString, mLabelFont, LabelBrush, mImageOrigin.X - mAxisBuffer * 2 - LabelSize.Width, YTick - CType(LabelSize.Height / 2, Integer))
        Next

        'The axes, closed into a box with the top and right edges when asked
        g.DrawLine(AxisPen, mImageOrigin.X, mImageOrigin.Y, PlotRight, mImageOrigin.Y)
        g.DrawLine(AxisPen, mImageOrigin.X, mImageOrigin.Y, mImageOrigin.X, PlotTop)
        If mUseBoxAxis Then
            g.DrawLine(AxisPen, mImageOrigin.X, PlotTop, PlotRight, PlotTop)
            g.DrawLine(AxisPen, PlotRight, PlotTop, PlotRight, mImageOrigin.Y)
        End If

        ' X labels go at row origin + 2 * MaxLabelHeight. mAxisBuffer \ 2 + 1 = 3 puts them at
        ' row 256, below the ticks that end at 254; 20 high, they end above the X caption at 278.
        ' Each routine returns at once for the other kind of X axis.
        DrawXAxisLabelsNumeric(mAxisBuffer \ 2 + 1)
        DrawXAxisLabelsDate(mAxisBuffer \ 2 + 1)
    End Sub
    ''' <summary>
    ''' The screen row of a Y value by AddPoint's mapping: on the plot from row 30 to 250 the lower
    ''' Y bound lands on row 250 and the higher on row 30.
    ''' </summary>
    Private Function YAxisRow(ByVal Y As Double) As Integer
        Return mImageHeight - CType(((Y - mLowerYBound) / (mHigherYBound - mLowerYBound) * -mImageHeightAfterOrigin) + (mImageHeight - mImageOrigin.Y), Integer)
    End Function
    ''' <summary>
    ''' Decimal places for the Y labels, used both to measure them and to draw them.
    ''' </summary>
    Private Function YAxisLabelDigits(ByVal stepsize As Double) As Integer
        Dim digits As Integer
        ' Decimal places for Y labels come from the Y range: none above 1000, one above 10,
        ' two above 1, down to six above 0.0001. Smaller ranges are not rounded. A range of 0
        ' to 50 gives one decimal.
        If stepsize > 10 ^ 3 Then
            digits = 0
        ElseIf stepsize > 10 ^ 1 Then
            digits = 1
        ElseIf stepsize > 10 ^ 0 Then
            digits = 2
        ElseIf stepsize > 10 ^ -1 Then
            digits = 3
        ElseIf stepsize > 10 ^ -2 Then
            digits = 4
        ElseIf stepsize > 10 ^ -3 Then
            digits = 5
        ElseIf stepsize > 10 ^ -4 Then
            digits = 6
        Else
            digits = 999
        End If
        Return digits
    End Function
End Class
