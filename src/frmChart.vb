' Charts live logged values as line series. The Load handler fills the context menu from the EFI
' data items in Data.xml. Picking a menu entry toggles two things together: a ChartDataItem in
' DataRequestItems and a FastLine series with the same name. Each item's data key comes from
' ListView1 on the owning frmDataLogger, and UpdateValues, given a data row, appends one point per
' selected item that the row carries, timed from its first call. Menu text, series names and the
' list's column 0 text must all match, and right-dragging the chart moves the whole form.
Imports System.IO


Public Class frmChart

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim seriesData As Dundas.Charting.WinControl.Series()

    ''' <summary>
    ''' Items currently charted, one per checked menu entry; each SeriesName is also the name of its
    ''' chart series, which UpdateValues relies on to find where to add points.
    ''' </summary>
    Public DataRequestItems As ArrayList = New ArrayList
    ''' <summary>
    ''' Date.MinValue means no row has been plotted yet; the first UpdateValues call stamps it, and
    ''' every X value is measured from it.
    ''' </summary>
    Public dteStartTime As Date
    ''' <summary>
    ''' Right-button drag state: set on press and cleared on release, with the press point kept so
    ''' MouseMove can shift the form by the cursor's offset.
    ''' </summary>
    Private blnMoving As Boolean = False
    Private MouseDownX As Integer
    Private MouseDownY As Integer

    Private Sub frmChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load Default Template
        If File.Exists(Application.StartupPath & "\ChartTemplates\ChartDefault.xml") = True Then
            ' The template is optional; without the file the chart keeps its designer settings.
            Chart1.LoadTemplate(Application.StartupPath & "\ChartTemplates\ChartDefault.xml")
        End If

        SetChartStyle()

        LoadContextMenuDataItems()

        ' Clearing after the template load drops any series it or the designer added, so the only
        ' series are those created by menu picks and tracked in DataRequestItems.
        Chart1.Series.Clear()

    End Sub

    Private Sub SetChartStyle()

        ' Styles the elapsed-time X axis; TestChart applies the same settings.
        With Chart1.ChartAreas(0).AxisX
            'Label setting.
            .LabelStyle.Format = "HH:mm:ss"
            'Don't fit labels into plot area.
            .LabelsAutoFit = False
            'Display labels vertically.
            .LabelStyle.FontAngle = 90
            'Skip last label (if not enough space).
            .LabelStyle.ShowEndLabels = False
            'Set font size.
            .LabelStyle.Font = New System.Drawing.Font("Arial", 8)
            'Grid spacing.
            .MinorGrid.Interval = 10
            'Enable grid lines.
            .MinorGrid.Enabled = True
            'grid line style.
            .MinorGrid.LineStyle = Dundas.Charting.WinControl.ChartDashStyle.Dot
            'Grid spacing.
            .MajorGrid.Interval = 20
            'grid line style.
            .MajorGrid.LineStyle = Dundas.Charting.WinControl.ChartDashStyle.Dash

        End With

    End Sub

    ''' <summary>
    ''' Toggles one data item. The clicked text is at once the series name, the DataItem and the
    ''' lookup key in the owner's list, so unchecking finds both the request entry and the series by
    ''' that text.
    ''' </summary>
    Private Sub CMenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuItemClicked As MenuItem
        Dim cdiNewItem As Globals.ChartDataItem
        mnuItemClicked = DirectCast(sender, MenuItem)

        'Clear existing selection
        If mnuItemClicked.Checked = True Then
            mnuItemClicked.Checked = False
            Dim cdi As Globals.ChartDataItem
            For Each cdi In DataRequestItems
                If cdi.SeriesName = mnuItemClicked.Text Then
                    ' Removing an item invalidates the For Each enumerator, so the loop must exit
                    ' right after the removal.
                    DataRequestItems.Remove(cdi)
                    Exit For
                End If
            Next

            Chart1.Series.Remove(Chart1.Series(mnuItemClicked.Text))
        Else
            mnuItemClicked.Checked = True
            ' Both names come from the menu text, which is the Display attribute from Data.xml.
            cdiNewItem.SeriesName = mnuItemClicked.Text
            cdiNewItem.DataItem = mnuItemClicked.Text

            ' Nothing comes back when no row in the owner's list has this text in column 0.
            cdiNewItem.DataKey = LookUpDataKey(cdiNewItem.DataItem)


            ' Every item gets the same fixed 0 to 255 range.
            cdiNewItem.Min = 0
            cdiNewItem.Max = 255

            DataRequestItems.Add(cdiNewItem)

            Dim seriesNew As Dundas.Charting.WinControl.Series
            ' The series shares the request entry's name so UpdateValues and the uncheck branch
            ' can find it by name.
            seriesNew = New Dundas.Charting.WinControl.Series(cdiNewItem.SeriesName)
            seriesNew.Type = Dundas.Charting.WinControl.SeriesChartType.FastLine
            seriesNew.XValueType = Dundas.Charting.WinControl.ChartValueTypes.DateTime
            seriesNew.YValueType = Dundas.Charting.WinControl.ChartValueTypes.Double

            Chart1.Series.Add(seriesNew)
        End If

    End Sub

    ''' <summary>
    ''' Adds one point per requested item to that item's series, using the row's value under the
    ''' item's DataKey as Y and the elapsed time as X.
    ''' </summary>
    Public Sub UpdateValues(ByRef dr As DataRow)

        If dteStartTime = Date.MinValue Then
            dteStartTime = Now

        End If

        Dim cdi As Globals.ChartDataItem
        For Each cdi In DataRequestItems
            ' Rows lacking the key's column, or holding DBNull there, add no point for that item,
            ' so series can end up with different point counts.
            If dr.Table.Columns.Contains(cdi.DataKey) AndAlso IsDBNull(dr(cdi.DataKey)) = False Then
                ' Elapsed time is the OLE Automation date difference turned back into a Date and
                ' formatted. For example, starting at 10:00:00.000 and called at 10:01:05.250
                ' gives 65.25 s, about 0.000755 days, which formats as 00:01:05.250. Only hours
                ' are shown, so 25 hours elapsed prints as 01.
                Chart1.Series(cdi.SeriesName).Points.AddXY(Format(Date.FromOADate(Date.Now.ToOADate - dteStartTime.ToOADate), "HH:mm:ss.fff"), dr(cdi.DataKey))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Maps a display text to its data key by scanning the owner's ListView1 and returns Nothing
    ''' when no row matches. The cast throws if the owner is another form type.
    ''' </summary>
    Private Function LookUpDataKey(ByVal sDisplayText As String) As String
        Dim lvi As ListViewItem

        ' Owner must be a frmDataLogger. Column 0 holds the display text and the row's Tag holds the
        ' data key.
        For Each lvi In CType(Me.Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then Return CStr(lvi.Tag)
        Next

    End Function

    ''' <summary>
    ''' Uses the same scan as LookUpDataKey but parses column 5 as a Double. It returns 0 when no
    ''' row matches, and CDbl throws if the text isn't numeric.
    ''' </summary>
    Private Function LookUpMin(ByVal sDisplayText As String) As Double
        Dim lvi As ListViewItem

        For Each lvi In CType(Me.Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then Return CDbl(lvi.SubItems(5).Text)
        Next

    End Function

    ''' <summary>
    ''' Works as LookUpMin does, reading column 6 instead.
    ''' </summary>
    Private Function LookUpMax(ByVal sDisplayText As String) As Double

        Dim lvi As ListViewItem

        For Each lvi In CType(Me.Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then Return CDbl(lvi.SubItems(6).Text)
        Next

    End Function

    ''' <summary>
    ''' Draws 101 random points on a single Series1, 10 ms apart, with values from 10 to 254 because
    ''' Random.Next's upper bound is exclusive. DoEvents lets the chart repaint while the loop holds
    ''' the UI thread.
    ''' </summary>
    Private Sub TestChart()
        With Chart1.ChartAreas(0).AxisX
            'Label setting.
            .LabelStyle.Format = "HH:mm:ss"
            'Don't fit labels into plot area.
            .LabelsAutoFit = False
            'Display labels vertically.
            .LabelStyle.FontAngle = 90
            'Skip last label (if not enough space).
            .LabelStyle.ShowEndLabels = False
            'Set font size.
            .LabelStyle.Font = New System.Drawing.Font("Arial", 8)
            'Grid spacing.
            .MinorGrid.Interval = 10
            'Enable grid lines.
            .MinorGrid.Enabled = True
            'grid line style.
            .MinorGrid.LineStyle = Dundas.Charting.WinControl.ChartDashStyle.Dot
            'Grid spacing.
            .MajorGrid.Interval = 20
            'grid line style.
            .MajorGrid.LineStyle = Dundas.Charting.WinControl.ChartDashStyle.Dash
        End With

        Chart1.Series.Clear()

        Dim dteStart As Date = Now

        Dim seriesOne As Dundas.Charting.WinControl.Series
        seriesOne = New Dundas.Charting.WinControl.Series("Series1")
        seriesOne.Type = Dundas.Charting.WinControl.SeriesChartType.FastLine
        seriesOne.XValueType = Dundas.Charting.WinControl.ChartValueTypes.DateTime
        seriesOne.YValueType = Dundas.Charting.WinControl.ChartValueTypes.Double

        Chart1.Series.Add(seriesOne)

        Dim r As Random = New Random()

        For i As Integer = 0 To 100

            Chart1.Series("Series1").Points.AddXY(Format(Date.FromOADate(Date.Now.ToOADate - dteStart.ToOADate), "HH:mm:ss.fff"), r.Next(10, 255))

            System.Threading.Thread.Sleep(10)

            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Pairs the list index with the series index, so list rows must be in the same order as
    ''' Chart1.Series. CBool treats both Checked and Indeterminate as enabled.
    ''' </summary>
    Private Sub lvPlotItems_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        'Turn series on or off
        Chart1.Series(e.Index).Enabled = CBool(e.NewValue)

    End Sub

#Region " Y Values "

    ''' <summary>
    ''' Creates Y axis for the selected series.
    ''' </summary>
    ''' <param name="series">Series containing data plotted against axis to create.</param>
    ''' <param name="area">Chart area which belongs to the series.</param>
    ''' <param name="chart">Chart which to draw axis onto.</param>
    ''' <param name="axisOffset">Axis offset.</param>
    ''' <param name="labelsSize">Space used for drawing labels.</param>
    Public Sub CreateYAxis(ByVal chart As Dundas.Charting.WinControl.Chart, ByVal area As Dundas.Charting.WinControl.ChartArea, ByVal series As Dundas.Charting.WinControl.Series, ByVal axisOffset As Single, ByVal labelsSize As Single)
        ' Add Y Value axis
        Dim areaAxis As Dundas.Charting.WinControl.ChartArea = chart.ChartAreas.Add("ChartArea_" + series.Name)

        ' Value axis color settings
        areaAxis.BackColor = Color.Transparent
        areaAxis.BorderColor = Color.Transparent
        ' The overlay area copies the source area's outer and inner positions so the moved series
        ' plots exactly over it, while its own axes stay hidden.
        areaAxis.Position.FromRectangleF(area.Position.ToRectangleF())
        areaAxis.InnerPlotPosition.FromRectangleF(area.InnerPlotPosition.ToRectangleF())

        areaAxis.AxisX.MajorGrid.Enabled = False
        areaAxis.AxisX.MajorTickMark.Enabled = False
        areaAxis.AxisX.LabelStyle.Enabled = False

        areaAxis.AxisY.MajorGrid.Enabled = False
        areaAxis.AxisY.MajorTickMark.Enabled = False
        areaAxis.AxisY.LabelStyle.Enabled = False
        areaAxis.AxisY.StartFromZero = area.AxisY.StartFromZero

        ' From here the series draws in the transparent overlay, so series "RPM" lands in
        ' "ChartArea_RPM" and the next area is named "AxisY_ChartArea_RPM".
        series.ChartArea = areaAxis.Name

        ' Add 2nd Y Value axis
        Dim areaAxisCopy As Dundas.Charting.WinControl.ChartArea = chart.ChartAreas.Add("AxisY_" + series.ChartArea)

        ' Value axis color settings
        areaAxisCopy.BackColor = Color.Transparent
        areaAxisCopy.BorderColor = Color.Transparent
        areaAxisCopy.Position.FromRectangleF(chart.ChartAreas(series.ChartArea).Position.ToRectangleF())
        areaAxisCopy.InnerPlotPosition.FromRectangleF(chart.ChartAreas(series.ChartArea).InnerPlotPosition.ToRectangleF())

        ' Add copy of the series to reproduce axis labels
        Dim seriesCopy As Dundas.Charting.WinControl.Series = chart.Series.Add(series.Name + "_Copy")
        ' The copy exists only so the second area's Y axis scales to the same values. Only each
        ' point's first Y value is copied, and points added to the series later are not.
        seriesCopy.Type = series.Type

        ' Add points to the series
        For Each point As Dundas.Charting.WinControl.DataPoint In series.Points
            seriesCopy.Points.AddXY(point.XValue, point.YValues(0))
        Next

        ' Hide series
        seriesCopy.ShowInLegend = False
        seriesCopy.Color = Color.Transparent
        seriesCopy.BorderColor = Color.Transparent
        seriesCopy.ChartArea = areaAxisCopy.Name

        ' Hide additional series X axis
        areaAxisCopy.AxisX.LineWidth = 0
        areaAxisCopy.AxisX.MajorGrid.Enabled = False
        areaAxisCopy.AxisX.MajorTickMark.Enabled = False
        areaAxisCopy.AxisX.LabelStyle.Enabled = False
        areaAxisCopy.AxisY.MajorGrid.Enabled = False
        areaAxisCopy.AxisY.StartFromZero = area.AxisY.StartFromZero

        ' Adjust additional axis area position
        areaAxisCopy.Position.X = areaAxisCopy.Position.X - axisOffset
        areaAxisCopy.InnerPlotPosition.X = areaAxisCopy.InnerPlotPosition.X + labelsSize
    End Sub

#End Region

    Private Sub Chart1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseDown
        If e.Button = MouseButtons.Right Then
            blnMoving = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub Chart1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseUp
        If e.Button = MouseButtons.Right Then
            blnMoving = False
        End If
    End Sub

    Private Sub Chart1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseMove
        If blnMoving = True Then
            Dim pLocal As System.Drawing.Point = New Point
            ' The press point stays fixed in chart coordinates, and moving the form by the
            ' cursor's offset brings the cursor back over it, so each move adds only the new drag
            ' distance. Pressed at (50,40) and now at (58,37), the form moves 8 right and 3 up.
            pLocal.X = Me.Location.X + (e.X - MouseDownX)
            pLocal.Y = Me.Location.Y + (e.Y - MouseDownY)
            Me.Location = pLocal
        End If
    End Sub

    Private Sub LoadContextMenuDataItems()
        ' Clearing first lets the menu be rebuilt without duplicate entries.
        Me.ContextMenu1.MenuItems.Clear()

        ' The first entry gets no click handler here; the separator keeps it apart from the data
        ' items.
        Dim m As MenuItem = Me.ContextMenu1.MenuItems.Add("Set Data Items...")
        m = Me.ContextMenu1.MenuItems.Add("-")

        AddDataItems()

    End Sub

    Private Sub AddDataItems()
        'load default
        Dim sDefaultPath As String = Application.StartupPath & "\DataSettings\Data.xml"
        Dim xmlDoc As Object
        xmlDoc = New System.Xml.XmlDocument
        ' With no resolver, external DTDs or entities referenced by the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        ' Unlike the chart template, this file's existence is not checked first, so a missing file
        ' throws from the Load handler.
        xmlDoc.Load(sDefaultPath)

        Dim nodes As System.Xml.XmlNodeList
        nodes = xmlDoc.SelectNodes("/EvteToDataLogger/vehicle/ecu/Mode2/DataListItem")

        Dim cNode As System.Xml.XmlNode
        For Each cNode In nodes
            ' Only items under the ecu element named EFI are offered; an ecu without a name
            ' attribute makes GetNamedItem return Nothing, and this line then throws.
            If cNode.ParentNode.ParentNode.Attributes.GetNamedItem("name").Value = "EFI" Then
                ' The Display text becomes the menu text and, through CMenuClick, the series name
                ' and lookup key.
                Me.ContextMenu1.MenuItems.Add(cNode.Attributes.GetNamedItem("Display").Value, New EventHandler(AddressOf CMenuClick))
            End If
        Next

    End Sub

End Class
