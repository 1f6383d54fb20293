' Shows a floating gauge form whose layout comes from a template file and whose pointers are
' driven by rows of logged data. On Load the template is loaded, the context menu is rebuilt with
' one submenu per gauge pointer listing the EFI data items from Data.xml, and saved scale ranges
' are applied. Picking a menu entry rebuilds DataRequestItems from the menu's check marks, looking
' up key and range in the owner's ListView1. UpdateValues then copies matching row columns onto
' the pointers and indicators. Dragging with the left button moves the form, and the close entry
' removes it from lstGauges and disposes it.
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Xml

Public Class frmGauge
    Public GaugeTemplateFile As String
    ''' <summary>
    ''' Copied into the container's RefreshRate during Load; it stays 0 when the form is built by a
    ''' constructor that takes no rate.
    ''' </summary>
    Public GaugeRefreshRate As Double

    ''' <summary>
    ''' Path of the template loaded in Load; set by the constructors or the GaugeTemplateFileName
    ''' property, and it must be set before the form is shown.
    ''' </summary>
    Private _GaugeTemplateFileName As String
    ''' <summary>
    ''' Holds one GaugeDataItem per pointer that has a data item chosen; rebuilt by CMenuClick and
    ''' read by AddDataItems, SetGaugeMinMax and UpdateValues.
    ''' </summary>
    Public DataRequestItems As New ArrayList
    Private WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' True between a left-button press and release on the gauge container; MouseMove only drags
    ''' the form while it is set.
    ''' </summary>
    Private blnMoving As Boolean = False
    ''' <summary>
    ''' Press position in the container's own coordinates, used as the drag anchor.
    ''' </summary>
    Private MouseDownX As Integer
    Private MouseDownY As Integer

    'Used For Designer Initilised Gauges
    Sub New(ByVal GaugeTemplateFile As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        _GaugeTemplateFileName = GaugeTemplateFile
    End Sub

    Sub New(ByVal GaugeTemplateFile As String, ByVal Top As Integer, ByVal Left As Integer, ByVal Height As Integer, ByVal width As Integer, ByVal RefreshRate As Double)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        _GaugeTemplateFileName = GaugeTemplateFile
        GaugeRefreshRate = RefreshRate
        ' A manual start position is needed so the Top and Left set below are kept when the form
        ' is shown.
        Me.StartPosition = FormStartPosition.Manual
        Me.Top = Top
        Me.Left = Left
        Me.Height = Height
        Me.Width = width
    End Sub

    Sub New(ByVal GaugeTemplateFile As String, ByVal Top As Integer, ByVal Left As Integer, ByVal Height As Integer, ByVal width As Integer, ByVal RefreshRate As Double, ByVal arrDataRequestItems As ArrayList, ByRef frmOwner As frmDataLogger)
        MyBase.New()

        ' The owner is set here because Load, the menu builder and the lookup functions all cast
        ' Owner to frmDataLogger and read its ListView1. Forms built with the other constructors need
        ' Owner set to a frmDataLogger before they are shown.
        Me.Owner = frmOwner
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        _GaugeTemplateFileName = GaugeTemplateFile
        GaugeRefreshRate = RefreshRate
        Me.StartPosition = FormStartPosition.Manual
        Me.Top = Top
        Me.Left = Left
        Me.Height = Height
        Me.Width = width
        ' The list is shared with the caller rather than copied, so the Clear and Add calls in
        ' CMenuClick change the caller's list too.
        DataRequestItems = arrDataRequestItems
    End Sub

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    'Sets/returns the gauge template filename
    Public Property GaugeTemplateFileName() As String
        Get
            Return _GaugeTemplateFileName
        End Get
        Set(ByVal Value As String)
            _GaugeTemplateFileName = Value
        End Set
    End Property

    Private Sub frmGauge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The template must load first, because the menu builder and SetGaugeMinMax look gauges
        ' and pointers up by the names it defines.
        Me.GaugeContainer1.Serializer.Load(_GaugeTemplateFileName)
        Me.GaugeContainer1.Height = Me.Height
        Me.GaugeContainer1.Width = Me.Width
        GaugeContainer1.RefreshRate = GaugeRefreshRate

        LoadDataItemsListView()

        ' Runs last so the saved ranges in DataRequestItems override the ranges stored in the
        ' template.
        SetGaugeMinMax()

    End Sub

    Public Sub LoadDataItemsListView()
        'Builds the context menu with the available data items for each gauge pointer

        Dim lvwDataItems As ListView = CType(Me.Owner, frmDataLogger).ListView1
        ' Clearing first lets this run again without duplicating entries; the close and resize
        ' items are re-added at the end.
        Me.ContextMenu1.MenuItems.Clear()
        Dim m As MenuItem = Me.ContextMenu1.MenuItems.Add("Data Items...")

        Dim LinearGauge As Dundas.Gauges.WinControl.LinearGauge
        Dim LinearGaugePointer As Dundas.Gauges.WinControl.LinearPointer
        Dim CircularGauge As Dundas.Gauges.WinControl.CircularGauge
        Dim CircularGaugePointer As Dundas.Gauges.WinControl.CircularPointer

        ' One submenu per pointer, titled "Gauge: <gauge> / Pointer: <pointer>"; FindMenuItem
        ' relies on this exact text to find it again.
        For Each LinearGauge In Me.GaugeContainer1.LinearGauges
            For Each LinearGaugePointer In LinearGauge.Pointers
                m = Me.ContextMenu1.MenuItems.Add("Gauge: " & LinearGauge.Name & " / Pointer: " & LinearGaugePointer.Name)
                AddDataItems(m, LinearGauge.Name, LinearGaugePointer.Name)
            Next
        Next

        For Each CircularGauge In Me.GaugeContainer1.CircularGauges
            For Each CircularGaugePointer In CircularGauge.Pointers
                m = Me.ContextMenu1.MenuItems.Add("Gauge: " & CircularGauge.Name & " / Pointer: " & CircularGaugePointer.Name)
                AddDataItems(m, CircularGauge.Name, CircularGaugePointer.Name)
            Next
        Next

        ' A "-" caption renders as a separator line.
        m = Me.ContextMenu1.MenuItems.Add("-")
        Me.ContextMenu1.MenuItems.Add(mnuResizeGauge)
        Me.ContextMenu1.MenuItems.Add(mnuCloseGauge)

    End Sub

    Public Sub AddDataItems(ByVal mnu As MenuItem, ByVal sGaugeName As String, ByVal sPointerName As String)

        Dim nodes As XmlNodeList
        Dim Node As XmlNode
        Dim strFileName As String = Application.StartupPath & "\DataSettings\Data.xml"
        Dim xmlDoc As Object = New XmlDocument
        ' Setting XmlResolver to Nothing stops the document from resolving external resources such
        ' as DTDs while it loads; xmlDoc is typed Object, so these calls bind late.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(strFileName)
        'Get the specified nodes
        nodes = xmlDoc.SelectNodes("/EvteToDataLogger/vehicle/ecu/Mode2/DataListItem")
        Dim Item As Globals.GaugeDataItem
        'Loop through nodes.
        For Each Node In nodes
            ' A DataListItem's grandparent is the ecu element, so only items under an ecu named
            ' EFI are offered.
            If Node.ParentNode.ParentNode.Attributes.GetNamedItem("name").Value = "EFI" Then
                ' Every entry shares the CMenuClick handler; its Display text is the key matched
                ' against DataRequestItems and the owner's ListView.
                mnu.MenuItems.Add(Node.Attributes.GetNamedItem("Display").Value, AddressOf Me.CMenuClick)
                For Each Item In DataRequestItems
                    If Item.DataItem = Node.Attributes.GetNamedItem("Display").Value And _
                    Item.GaugeName = sGaugeName And _
                    Item.GaugePointerName = sPointerName Then
                        ' The entry just added is last in the submenu, so Count - 1 addresses it;
                        ' it is checked when a saved request matches its data item, gauge and
                        ' pointer.
                        mnu.MenuItems.Item(mnu.MenuItems.Count - 1).Checked = True
                    End If
                Next
            End If
        Next

    End Sub

    Private Sub SetGaugeMinMax()

        ' Only the first scale of each named gauge gets the range; state and numeric indicator
        ' entries fall through the Select untouched.
        Dim GaugeDataItem As Globals.GaugeDataItem
        For Each GaugeDataItem In DataRequestItems
            Select Case GaugeDataItem.GaugeType
                Case Globals.gType.CircularGauge
                    Me.GaugeContainer1.CircularGauges.Item(GaugeDataItem.GaugeName).Scales(0).Minimum = GaugeDataItem.Min
                    Me.GaugeContainer1.CircularGauges.Item(GaugeDataItem.GaugeName).Scales(0).Maximum = GaugeDataItem.Max
                Case Globals.gType.LinearGauge
                    Me.GaugeContainer1.LinearGauges.Item(GaugeDataItem.GaugeName).Scales(0).Minimum = GaugeDataItem.Min
                    Me.GaugeContainer1.LinearGauges.Item(GaugeDataItem.GaugeName).Scales(0).Maximum = GaugeDataItem.Max
            End Select
        Next

    End Sub

    Private Sub CMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Handles the Data Item Select Items
        Dim mnu As MenuItem = CType(sender, MenuItem)
        Dim mnuItem As MenuItem
        Dim mnuDataItem As MenuItem
        ' Unchecking every other sibling first keeps at most one data item checked per pointer.
        For Each mnuItem In mnu.Parent.MenuItems
            If mnuItem IsNot mnu Then mnuItem.Checked = False
        Next
        ' MenuItem does not toggle its own check mark, so this flip sets the new state: clicking a
        ' checked item clears it and leaves that pointer with no data item.
        If mnu.Checked Then
            mnu.Checked = False
        Else
            mnu.Checked = True
        End If
        ' The list is then rebuilt from scratch from the check marks of every submenu, not only
        ' the one clicked.
        DataRequestItems.Clear()

        Dim LinearGauge As Dundas.Gauges.WinControl.LinearGauge
        Dim LinearGaugePointer As Dundas.Gauges.WinControl.LinearPointer

        For Each LinearGauge In Me.GaugeContainer1.LinearGauges
            For Each LinearGaugePointer In LinearGauge.Pointers
                mnuItem = FindMenuItem("Gauge: " & LinearGauge.Name & " / Pointer: " & LinearGaugePointer.Name)
                ' Exit For keeps only the first checked entry, so each pointer yields at most one
                ' GaugeDataItem.
                For Each mnuDataItem In mnuItem.MenuItems
                    If mnuDataItem.Checked = True Then
                        Dim Item As New Globals.GaugeDataItem
                        Item.GaugeType = Globals.gType.LinearGauge
                        Item.GaugeName = LinearGauge.Name
                        Item.GaugePointerName = LinearGaugePointer.Name
                        Item.DataItem = mnuDataItem.Text
                        ' The key comes from the matching ListView row's Tag and the range from
                        ' its sixth and seventh columns; the scale is updated at once so the new
                        ' range shows without reloading.
                        Item.DataKey = LookUpDataKey(Item.DataItem)
                        Item.Min = LookUpMin(Item.DataItem)
                        Item.Max = LookUpMax(Item.DataItem)
                        LinearGauge.Scales(0).Minimum = Item.Min
                        LinearGauge.Scales(0).Maximum = Item.Max
                        Me.DataRequestItems.Add(Item)
                        Exit For
                    End If
                Next
            Next
        Next
        Dim CircularGauge As Dundas.Gauges.WinControl.CircularGauge
        Dim CircularGaugePointer As Dundas.Gauges.WinControl.CircularPointer
        ' Circular gauges are handled the same way; the menu has no entries for state or numeric
        ' indicators, so this handler never builds requests for them.
        For Each CircularGauge In Me.GaugeContainer1.CircularGauges
            For Each CircularGaugePointer In CircularGauge.Pointers
                mnuItem = FindMenuItem("Gauge: " & CircularGauge.Name & " / Pointer: " & CircularGaugePointer.Name)
                For Each mnuDataItem In mnuItem.MenuItems
                    If mnuDataItem.Checked = True Then
                        Dim Item As New Globals.GaugeDataItem
                        Item.GaugeType = Globals.gType.CircularGauge
                        Item.GaugeName = CircularGauge.Name
                        Item.GaugePointerName = CircularGaugePointer.Name
                        Item.DataItem = mnuDataItem.Text
                        Item.DataKey = LookUpDataKey(Item.DataItem)
                        Item.Min = LookUpMin(Item.DataItem)
                        Item.Max = LookUpMax(Item.DataItem)
                        CircularGauge.Scales(0).Minimum = Item.Min
                        CircularGauge.Scales(0).Maximum = Item.Max
                        Me.DataRequestItems.Add(Item)
                        Exit For
                    End If
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Searches only the top level of the context menu, where the per-pointer submenus live;
    ''' returns Nothing when no caption matches.
    ''' </summary>
    Private Function FindMenuItem(ByVal sName As String) As MenuItem
        Dim mnuItem As MenuItem
        For Each mnuItem In Me.ContextMenu1.MenuItems
            If mnuItem.Text = sName Then
                Return mnuItem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the first column's text, the same Display string used for the menu captions, and
    ''' returns the row's Tag as the key.
    ''' </summary>
    Private Function LookUpDataKey(ByVal sDisplayText As String) As String
        Dim oListViewItem As ListViewItem
        For Each oListViewItem In CType(Me.Owner, frmDataLogger).ListView1.Items
            If oListViewItem.SubItems(0).Text = sDisplayText Then
                Return oListViewItem.Tag
            End If
        Next
    End Function
    ''' <summary>
    ''' Parses the sixth column with CDbl, which follows the current culture's number format.
    ''' </summary>
    Private Function LookUpMin(ByVal sDisplayText As String) As Double
        Dim oListViewItem As ListViewItem
        For Each oListViewItem In CType(Me.Owner, frmDataLogger).ListView1.Items
            If oListViewItem.SubItems(0).Text = sDisplayText Then
                Return CDbl(oListViewItem.SubItems(5).Text)
            End If
        Next
    End Function
    ''' <summary>
    ''' Reads the seventh column, parsed the same way as in LookUpMin.
    ''' </summary>
    Private Function LookUpMax(ByVal sDisplayText As String) As Double
        Dim oListViewItem As ListViewItem
        For Each oListViewItem In CType(Me.Owner, frmDataLogger).ListView1.Items
            If oListViewItem.SubItems(0).Text = sDisplayText Then
                Return CDbl(oListViewItem.SubItems(6).Text)
            End If
        Next
    End Function


    ''' <summary>
    ''' Called once per data row. Items whose DataKey is not a column of the row's table, or whose
    ''' value is DBNull, are skipped, so a row carrying only some columns updates only those
    ''' pointers.
    ''' </summary>
    Public Sub UpdateValues(ByRef dr As DataRow)
        Dim GaugeDataItem As Globals.GaugeDataItem
        For Each GaugeDataItem In DataRequestItems
            If dr.Table.Columns.Contains(GaugeDataItem.DataKey) AndAlso Not IsNothing(dr.Item(GaugeDataItem.DataKey)) Then
                If Not IsDBNull(dr.Item(GaugeDataItem.DataKey)) Then
                    Select Case GaugeDataItem.GaugeType
                        Case Globals.gType.CircularGauge
                            ' Gauges and pointers are found by the names stored when the item was
                            ' built, so those names must still exist in the loaded template.
                            Me.GaugeContainer1.CircularGauges.Item(GaugeDataItem.GaugeName).Pointers.Item(GaugeDataItem.GaugePointerName).Value = dr.Item(GaugeDataItem.DataKey)
                        Case Globals.gType.LinearGauge
                            Me.GaugeContainer1.LinearGauges.Item(GaugeDataItem.GaugeName).Pointers.Item(GaugeDataItem.GaugePointerName).Value = dr.Item(GaugeDataItem.DataKey)
                        ' The state and numeric indicator cases use only the gauge name; the
                        ' pointer name plays no part for them.
                        Case Globals.gType.StateIndicator
                            Me.GaugeContainer1.StateIndicators.Item(GaugeDataItem.GaugeName).Value = dr.Item(GaugeDataItem.DataKey)
                        Case Globals.gType.NumericIndicator
                            Me.GaugeContainer1.NumericIndicators.Item(GaugeDataItem.GaugeName).Value = dr.Item(GaugeDataItem.DataKey)
                    End Select
                End If
            End If
        Next
    End Sub

    Private Sub GaugeContainer1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GaugeContainer1.MouseDown

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            blnMoving = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub GaugeContainer1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GaugeContainer1.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            blnMoving = False
        End If
    End Sub

    Private Sub GaugeContainer1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GaugeContainer1.MouseMove
        Timer1.Enabled = False
        If blnMoving Then
            Dim pt As New System.Drawing.Point
            ' e is relative to the container, which moves with the form, so the offset from the
            ' press point is the distance to move. Pressed at (10, 10) and moved to (15, 12), the
            ' form shifts by (5, 2).
            pt.X = Me.Location.X + (e.X - MouseDownX)
            pt.Y = Me.Location.Y + (e.Y - MouseDownY)
            Me.Location = pt
        End If
    End Sub

    Private Sub mnuCloseGauge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseGauge.Click
        ' The form is taken out of lstGauges and its timer is stopped before Dispose releases it.
        lstGauges.Remove(Me)
        Timer1.Enabled = False
        Me.Dispose()
    End Sub

    Private Sub mnuResizeGauge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuResizeGauge.Click
        MsgBox("Sorry, You cant resize a gauge once it is created. This feature will be added later.")
    End Sub
End Class
