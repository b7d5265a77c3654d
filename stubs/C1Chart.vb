' Stand-in for ComponentOne's C1.Win.C1Chart, which no registry serves. It holds only the members
' XLS.vb calls and is a plain class, not a WinForms control: SaveImage draws the XY chart with
' System.Drawing, so no display is needed.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Namespace C1.Win.C1Chart

    Public Enum Chart2DTypeEnum
        XYPlot
    End Enum

    Public Enum LinePatternEnum
        Solid
    End Enum

    Public Enum SymbolShapeEnum
        None = 0
        Box = 1
    End Enum

    ''' <summary>
    ''' How the X axis labels its dates.
    ''' </summary>
    Public Enum FormatEnum
        DateDay = 8
        DateMonth = 21
    End Enum

    Public Class C1Chart
        Public Property Size As New Size(400, 300)
        ''' <summary>
        ''' The list starts with one group, so ChartGroups(1) throws an ArgumentOutOfRangeException
        ''' in this stub, while the C1Chart control always holds two chart groups, the second
        ''' plotted against the Y2 axis.
        ''' </summary>
        Public ReadOnly Property ChartGroups As New List(Of ChartGroup) From {New ChartGroup}
        Public ReadOnly Property ChartArea As New ChartArea
        ''' <summary>
        ''' SaveImage never reads Legend, so this stub draws no legend even when Visible is True,
        ''' unlike the C1Chart control, which draws a legend box beside the plot when it is visible.
        ''' </summary>
        Public ReadOnly Property Legend As New Legend

        ''' <summary>
        ''' Draws the series of chart group 0 at Size: the plot scaled to the data range, the grid,
        ''' the axis titles and labels, and each series as a line through its points with symbols.
        ''' </summary>
        Public Sub SaveImage(ByVal stream As Stream, ByVal format As ImageFormat)
            Dim series As List(Of ChartDataSeries) = ChartGroups(0).ChartData.SeriesList
            Dim xs = series.SelectMany(Function(s) s.X.Values).DefaultIfEmpty(0).ToList()
            Dim ys = series.SelectMany(Function(s) s.Y.Values).DefaultIfEmpty(0).ToList()
            Dim xMin As Double = xs.Min(), xMax As Double = xs.Max()
            Dim yMin As Double = ys.Min(), yMax As Double = ys.Max()
            If xMax = xMin Then xMin -= 1 : xMax += 1
            If yMax = yMin Then yMin -= 1 : yMax += 1
            Dim yStep As Double = NiceStep((yMax - yMin) / 8)
            yMin = Math.Floor(yMin / yStep) * yStep
            yMax = Math.Ceiling(yMax / yStep) * yStep

            Using bmp As New Bitmap(Size.Width, Size.Height), g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.Clear(ChartArea.Style.BackColor)
                Dim m As Margins = ChartArea.Margins
                Dim plot As New Rectangle(m.Left + 80, m.Top + 20, Size.Width - m.Left - m.Right - 180, Size.Height - m.Top - m.Bottom - 130)
                Using back As New SolidBrush(ChartArea.PlotArea.BackColor)
                    g.FillRectangle(back, plot)
                End Using
                Dim px = Function(x As Double) CSng(plot.Left + (x - xMin) / (xMax - xMin) * plot.Width)
                Dim py = Function(y As Double) CSng(plot.Bottom - (y - yMin) / (yMax - yMin) * plot.Height)

                Using text As New SolidBrush(ChartArea.Style.ForeColor), frame As New Pen(ChartArea.Style.ForeColor),
                      xGrid As New Pen(ChartArea.AxisX.GridMajor.Color), yGrid As New Pen(ChartArea.AxisY.GridMajor.Color)
                    Dim labelFont As Font = If(ChartArea.AxisY.Font, SystemFonts.DefaultFont)
                    ' Y: a label and grid line at each step.
                    For y As Double = yMin To yMax + yStep / 2 Step yStep
                        If ChartArea.AxisY.GridMajor.Visible Then g.DrawLine(yGrid, plot.Left, py(y), plot.Right, py(y))
                        Dim label As String = y.ToString("0.###")
                        Dim w As SizeF = g.MeasureString(label, labelFont)
                        g.DrawString(label, labelFont, text, plot.Left - w.Width - 4, py(y) - w.Height / 2)
                    Next
                    ' X: dates, at most one label in 40 pixels, turned by AnnotationRotation.
                    Dim dates = xs.Distinct().OrderBy(Function(x) x).ToList()
                    Dim every As Integer = Math.Max(1, CInt(Math.Ceiling(dates.Count * 40 / plot.Width)))
                    Dim dateFormat As String = If(ChartArea.AxisX.AnnoFormat = FormatEnum.DateMonth, "MM\/yyyy", "dd\/MM\/yyyy")
                    labelFont = If(ChartArea.AxisX.Font, SystemFonts.DefaultFont)
                    For i As Integer = 0 To dates.Count - 1 Step every
                        Dim x As Single = px(dates(i))
                        If ChartArea.AxisX.GridMajor.Visible Then g.DrawLine(xGrid, x, plot.Top, x, plot.Bottom)
                        Dim label As String = Date.FromOADate(dates(i)).ToString(dateFormat)
                        Dim state As GraphicsState = g.Save()
                        g.TranslateTransform(x, plot.Bottom + 6)
                        g.RotateTransform(ChartArea.AxisX.AnnotationRotation)
                        g.DrawString(label, labelFont, text, 0, 0)
                        g.Restore(state)
                    Next
                    g.DrawRectangle(frame, plot)

                    ' Axis titles: X centred beneath, Y turned up at the left.
                    Dim titleX As SizeF = g.MeasureString(ChartArea.AxisX.Text, labelFont)
                    g.DrawString(ChartArea.AxisX.Text, labelFont, text, plot.Left + (plot.Width - titleX.Width) / 2, Size.Height - m.Bottom - titleX.Height - 4)
                    Dim titleFont As Font = If(ChartArea.AxisY.Font, SystemFonts.DefaultFont)
                    Dim titleY As SizeF = g.MeasureString(ChartArea.AxisY.Text, titleFont)
                    Dim saved As GraphicsState = g.Save()
                    g.TranslateTransform(m.Left + 4, plot.Top + (plot.Height + titleY.Width) / 2)
                    g.RotateTransform(-90)
                    g.DrawString(ChartArea.AxisY.Text, titleFont, text, 0, 0)
                    g.Restore(saved)
                End Using

                For Each s As ChartDataSeries In series
                    Dim points = Enumerable.Range(0, Math.Min(s.X.Values.Count, s.Y.Values.Count)).
                        Select(Function(i) New PointF(px(s.X.Values(i)), py(s.Y.Values(i)))).ToArray()
                    If points.Length > 1 Then
                        Using line As New Pen(s.LineStyle.Color, s.LineStyle.Thickness)
                            g.DrawLines(line, points)
                        End Using
                    End If
                    If s.SymbolStyle.Shape = SymbolShapeEnum.Box Then
                        Dim half As Single = s.SymbolStyle.Size / 2.0F
                        Using fill As New SolidBrush(s.SymbolStyle.Color), outline As New Pen(s.SymbolStyle.OutlineColor, s.SymbolStyle.OutlineWidth)
                            For Each p As PointF In points
                                g.FillRectangle(fill, p.X - half, p.Y - half, s.SymbolStyle.Size, s.SymbolStyle.Size)
                                g.DrawRectangle(outline, p.X - half, p.Y - half, s.SymbolStyle.Size, s.SymbolStyle.Size)
                            Next
                        End Using
                    End If
                Next
                bmp.Save(stream, format)
            End Using
        End Sub

        ''' <summary>
        ''' 1, 2 or 5 times a power of ten, at least rough.
        ''' </summary>
        Private Shared Function NiceStep(ByVal rough As Double) As Double
            Dim power As Double = Math.Pow(10, Math.Floor(Math.Log10(rough)))
            For Each factor As Double In {1, 2, 5}
                If factor * power >= rough Then Return factor * power
            Next
            Return 10 * power
        End Function
    End Class

    Public Class ChartGroup
        Public Property ChartType As Chart2DTypeEnum
        Public ReadOnly Property ChartData As New ChartData
    End Class

    Public Class ChartData
        Public ReadOnly Property SeriesList As New ChartDataSeriesCollection
    End Class

    Public Class ChartDataSeriesCollection
        Inherits List(Of ChartDataSeries)

        Public Function AddNewSeries() As ChartDataSeries
            Dim series As New ChartDataSeries
            Add(series)
            Return series
        End Function
    End Class

    Public Class ChartDataSeries
        Public ReadOnly Property X As New ChartDataArray
        Public ReadOnly Property Y As New ChartDataArray
        Public ReadOnly Property LineStyle As New ChartLineStyle
        Public ReadOnly Property SymbolStyle As New ChartSymbolStyle
    End Class

    ''' <summary>
    ''' Dates are kept as OLE automation dates.
    ''' </summary>
    Public Class ChartDataArray
        Friend Values As New List(Of Double)

        Public Sub CopyDataIn(ByVal data As Array)
            Values = data.Cast(Of Object).Select(Function(v) If(TypeOf v Is Date, CDate(v).ToOADate(), Convert.ToDouble(v))).ToList()
        End Sub
    End Class

    Public Class ChartLineStyle
        Public Property Color As Color = Color.Black
        Public Property Pattern As LinePatternEnum
        Public Property Thickness As Integer = 1
    End Class

    Public Class ChartSymbolStyle
        Public Property Shape As SymbolShapeEnum
        Public Property Color As Color = Color.Black
        Public Property OutlineColor As Color = Color.Black
        Public Property Size As Integer = 5
        Public Property OutlineWidth As Integer = 1
    End Class

    Public Class ChartArea
        Public ReadOnly Property Style As New ChartStyle
        Public ReadOnly Property PlotArea As New ChartStyle
        Public ReadOnly Property Margins As New Margins
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
    End Class

    Public Class ChartStyle
        Public Property ForeColor As Color = Color.Black
        Public Property BackColor As Color = Color.White
    End Class

    Public Class Margins
        Public Property Top As Integer
        Public Property Left As Integer
        Public Property Bottom As Integer
        Public Property Right As Integer

        Public Sub SetMargins(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer)
            Me.Top = top
            Me.Left = left
            Me.Bottom = bottom
            Me.Right = right
        End Sub
    End Class

    Public Class Axis
        Public Property Font As Font
        ''' <summary>
        ''' The axis title.
        ''' </summary>
        Public Property Text As String = ""
        Public ReadOnly Property GridMajor As New ChartGridStyle
        Public Property AutoMajor As Boolean = True
        Public Property AutoMinor As Boolean = True
        Public Property AutoOrigin As Boolean = True
        Public Property AnnotationRotation As Integer
        Public Property AnnoFormat As FormatEnum
    End Class

    Public Class ChartGridStyle
        Public Property Visible As Boolean
        Public Property Color As Color = Color.LightGray
    End Class

    Public Class Legend
        Public Property Visible As Boolean
    End Class

End Namespace
