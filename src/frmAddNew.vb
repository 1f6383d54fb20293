' Lets the user pick a gauge template from the GaugeTemplates folder, preview it, bind each gauge
' pointer to a data item, and open a frmGauge widget for it. Choosing a template loads it into
' GaugeContainer1 and rebuilds ContextMenu1. That menu gets one submenu per pointer, listing the
' EFI items from Data.xml. Clicking an item leaves at most one checked per submenu and rescales
' the preview. cmdAdd_Click then reads those check marks, which are the only record of the
' bindings. The submenu text "Gauge: X / Pointer: Y" serves as the lookup key, and the LookUp
' functions need the Owner to be a frmDataLogger.
Imports Dundas.Gauges.WinControl
Imports Dundas.Gauges.Wizard

Partial Public Class frmAddNew

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Preselects the template named BlueData when such a file exists in the folder.
    ''' </summary>
    Private Sub frmAddNew_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFieldData("BlueData")
    End Sub

    Public Sub LoadFieldData(Optional ByVal sSelectedGaugeName As String = "")
        LoadTemplateCombo(sSelectedGaugeName)
    End Sub

    ''' <summary>
    ''' Entries are file names without their extension, and other methods rebuild the path as the
    ''' folder plus the entry plus ".xml". GetFiles throws if the GaugeTemplates folder is missing.
    ''' </summary>
    Public Sub LoadTemplateCombo(ByVal sSelectedGaugeName As String)
        Dim Tname As String

        cboTemplates.Items.Clear()

        For Each Tname In System.IO.Directory.GetFiles(Application.StartupPath & "\GaugeTemplates\", "*.xml")
            If System.IO.Path.GetFileNameWithoutExtension(Tname) = sSelectedGaugeName Then
                ' Add returns the new index, so selecting it at once raises SelectedIndexChanged.
                ' The preview and menu are therefore loaded before the remaining files are listed.
                cboTemplates.SelectedIndex = cboTemplates.Items.Add(System.IO.Path.GetFileNameWithoutExtension(Tname))
            Else
                cboTemplates.Items.Add(System.IO.Path.GetFileNameWithoutExtension(Tname))
            End If
        Next

    End Sub

    Public Sub LoadDataItemsListView()

        Dim ListView1 As ListView

        ' The Owner must be a frmDataLogger. The menu and every LookUp function depend on it, and the
        ' cast fails for any other owner.
        ListView1 = CType(Owner, frmDataLogger).ListView1

        ' Clearing drops every earlier check mark, so any template change or wizard close resets
        ' all pointer bindings.
        Me.ContextMenu1.MenuItems.Clear()


        Dim m As MenuItem

        m = Me.ContextMenu1.MenuItems.Add("Set Data Items...")

        m = Me.ContextMenu1.MenuItems.Add("-")


        Dim LinearGauge As LinearGauge
        Dim CircularGauge As CircularGauge
        Dim LinearPointer As LinearPointer
        Dim CircularPointer As CircularPointer

        For Each LinearGauge In GaugeContainer1.LinearGauges

            For Each LinearPointer In LinearGauge.Pointers
                ' This text must match exactly the strings built in CMenuClick and cmdAdd_Click,
                ' because FindMenuItem compares menu text to find the submenu.
                m = Me.ContextMenu1.MenuItems.Add("Gauge: " & LinearGauge.Name & " / Pointer: " & LinearPointer.Name)
                AddDataItems(m)
            Next
        Next

        For Each CircularGauge In GaugeContainer1.CircularGauges

            For Each CircularPointer In CircularGauge.Pointers
                m = Me.ContextMenu1.MenuItems.Add("Gauge: " & CircularGauge.Name & " / Pointer: " & CircularPointer.Name)
                AddDataItems(m)
            Next
        Next


    End Sub

    ''' <summary>
    ''' Data.xml is read from disk once per call, which means once per pointer. Each DataListItem
    ''' whose grandparent node has name EFI becomes a child item showing its Display text. That text
    ''' must equal a first-column entry in the owner's ListView1, or the LookUp functions find no
    ''' row. A node lacking either attribute makes .Value fail on a null result.
    ''' </summary>
    Public Sub AddDataItems(ByVal mnu As MenuItem)

        Dim sPath As String
        Dim DataNodes As Xml.XmlNodeList
        Dim DataNode As Xml.XmlNode

        sPath = Application.StartupPath & "\DataSettings\Data.xml"

        ' Declared as Object, so Load and SelectNodes are late-bound calls.
        Dim doc As Object = New Xml.XmlDocument
        doc.Load(sPath)
        DataNodes = doc.SelectNodes("/EvteToDataLogger/vehicle/ecu/Mode2/DataListItem")

        For Each DataNode In DataNodes

            'Add only EFI Items
            If DataNode.ParentNode.ParentNode.Attributes.GetNamedItem("name").Value = "EFI" Then
                mnu.MenuItems.Add(DataNode.Attributes.GetNamedItem("Display").Value, New EventHandler(AddressOf Me.CMenuClick))
            End If

        Next


    End Sub

    ''' <summary>
    ''' Works like a radio group that can also be unchecked: clicking a checked item clears the
    ''' whole submenu. Afterwards every pointer is re-scanned, not only the clicked one.
    ''' </summary>
    Private Sub CMenuClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim mnuItem As MenuItem

        mnuItem = CType(sender, MenuItem)

        ' This clears every other sibling, so each pointer submenu keeps at most one checked data
        ' item.
        For Each mnu As MenuItem In mnuItem.Parent.MenuItems
            If mnu IsNot mnuItem Then mnu.Checked = False
        Next

        If mnuItem.Checked Then
            mnuItem.Checked = False
        Else
            mnuItem.Checked = True
        End If

        Dim LinearGauge As LinearGauge
        Dim CircularGauge As CircularGauge
        Dim LinearPointer As LinearPointer
        Dim CircularPointer As CircularPointer

        Dim mnuTemp As MenuItem

        ' Only Scales(0) is set. With two bound pointers on one gauge, the pointer iterated last
        ' decides the range. Unbinding a pointer leaves the scale as it was.
        For Each LinearGauge In GaugeContainer1.LinearGauges

            For Each LinearPointer In LinearGauge.Pointers
                mnuTemp = FindMenuItem("Gauge: " & LinearGauge.Name & " / Pointer: " & LinearPointer.Name)
                For Each t As MenuItem In mnuTemp.MenuItems
                    If t.Checked Then
                        ' Example: checking RPM under a pointer sets that gauge's scale from the
                        ' RPM row, with column 5 as the minimum and column 6 as the maximum.
                        LinearGauge.Scales(0).Minimum = LookUpMin(t.Text)
                        LinearGauge.Scales(0).Maximum = LookUpMax(t.Text)
                        Exit For
                    End If
                Next
            Next
        Next

        For Each CircularGauge In GaugeContainer1.CircularGauges

            For Each CircularPointer In CircularGauge.Pointers
                mnuTemp = FindMenuItem("Gauge: " & CircularGauge.Name & " / Pointer: " & CircularPointer.Name)
                For Each t As MenuItem In mnuTemp.MenuItems
                    If t.Checked Then
                        CircularGauge.Scales(0).Minimum = LookUpMin(t.Text)
                        CircularGauge.Scales(0).Maximum = LookUpMax(t.Text)
                        Exit For
                    End If
                Next
            Next
        Next


    End Sub

    ''' <summary>
    ''' Checks run in order: template chosen, then refresh rate numeric. The widget is built before
    ''' any binding is known and disposed if none turns up.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        If cboTemplates.SelectedItem = "" Then
            MessageBox.Show("Please select a Graph Template to create a widget.")
            cboTemplates.Focus()
            Exit Sub
        End If

        If Not IsNumeric(txtRefreshRate.Text) Then
            MessageBox.Show("Refresh Rate must be a number", "Add New Gauge Widget", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtRefreshRate.Focus()
            Exit Sub
        End If


        Dim bDataItemSelected As Boolean = False
        ' The preview container's current height and width go to the widget. CDbl is safe here
        ' only because IsNumeric passed above.
        Dim fWidget As New frmGauge(Application.StartupPath & "\GaugeTemplates\" & cboTemplates.Text & ".xml", 0, 0, Me.GaugeContainer1.Height, Me.GaugeContainer1.Width, CDbl(txtRefreshRate.Text))

        Dim mnuTemp As MenuItem
        Dim LinearGauge As LinearGauge
        Dim CircularGauge As CircularGauge
        Dim LinearPointer As LinearPointer
        Dim CircularPointer As CircularPointer

        For Each LinearGauge In GaugeContainer1.LinearGauges

            For Each LinearPointer In LinearGauge.Pointers
                mnuTemp = FindMenuItem("Gauge: " & LinearGauge.Name & " / Pointer: " & LinearPointer.Name)
                For Each t As MenuItem In mnuTemp.MenuItems
                    If t.Checked Then
                        ' One GaugeDataItem per bound pointer. Exit For keeps it to the first
                        ' checked child, matching the one-check rule CMenuClick keeps.
                        Dim gd As New Globals.GaugeDataItem

                        gd.GaugeType = Globals.gType.LinearGauge

                        gd.GaugeName = LinearGauge.Name
                        gd.GaugePointerName = LinearPointer.Name

                        gd.DataItem = t.Text
                        ' DataKey is the Tag of the matching ListView row, not its display text.
                        gd.DataKey = LookUpDataKey(gd.DataItem)
                        gd.Min = LookUpMin(gd.DataItem)
                        gd.Max = LookUpMax(gd.DataItem)

                        LinearGauge.Scales(0).Minimum = gd.Min
                        LinearGauge.Scales(0).Maximum = gd.Max

                        fWidget.DataRequestItems.Add(gd)

                        bDataItemSelected = True
                        Exit For
                    End If
                Next
            Next
        Next

        For Each CircularGauge In GaugeContainer1.CircularGauges

            For Each CircularPointer In CircularGauge.Pointers
                mnuTemp = FindMenuItem("Gauge: " & CircularGauge.Name & " / Pointer: " & CircularPointer.Name)
                For Each t As MenuItem In mnuTemp.MenuItems
                    If t.Checked Then
                        Dim gd As New Globals.GaugeDataItem

                        gd.GaugeType = Globals.gType.CircularGauge

                        gd.GaugeName = CircularGauge.Name
                        gd.GaugePointerName = CircularPointer.Name

                        gd.DataItem = t.Text
                        gd.DataKey = LookUpDataKey(gd.DataItem)
                        gd.Min = LookUpMin(gd.DataItem)
                        gd.Max = LookUpMax(gd.DataItem)

                        CircularGauge.Scales(0).Minimum = gd.Min
                        CircularGauge.Scales(0).Maximum = gd.Max

                        fWidget.DataRequestItems.Add(gd)

                        bDataItemSelected = True
                        Exit For
                    End If
                Next
            Next
        Next

        If bDataItemSelected = False Then
            MessageBox.Show("Please select at least one data item for your gauge." & vbCrLf & "Use the right mouse button to select a data item for each gauge pointer listed.", "Add New Gauge Widget", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Disposing drops the widget, which was never shown, so nothing is added to lstGauges.
            fWidget.Dispose()
            Exit Sub
        End If

        Globals.lstGauges.Add(fWidget)

        ' The widget is owned by this dialog's owner, not by the dialog, and the dialog stays open
        ' for further widgets.
        fWidget.Owner = Me.Owner
        fWidget.Show()

    End Sub

    ''' <summary>
    ''' Searches only the top-level entries. It returns Nothing on no match, and callers index its
    ''' MenuItems without checking.
    ''' </summary>
    Private Function FindMenuItem(ByVal sName As String) As MenuItem
        For Each t As MenuItem In Me.ContextMenu1.MenuItems
            If t.Text = sName Then
                Return t
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first row whose first column matches. With no match the function ends without a
    ''' Return and yields Nothing.
    ''' </summary>
    Private Function LookUpDataKey(ByVal sDisplayText As String) As String

        For Each lvi As ListViewItem In CType(Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then
                Return CStr(lvi.Tag)
            End If
        Next

    End Function

    ''' <summary>
    ''' With no matching row this yields 0, and CDbl throws if column 5 holds non-numeric text.
    ''' </summary>
    Private Function LookUpMin(ByVal sDisplayText As String) As Double

        For Each lvi As ListViewItem In CType(Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then
                Return CDbl(lvi.SubItems(5).Text)
            End If
        Next

    End Function

    ''' <summary>
    ''' Like LookUpMin but reads column 6. An unmatched item therefore gives a 0 to 0 range.
    ''' </summary>
    Private Function LookUpMax(ByVal sDisplayText As String) As Double

        For Each lvi As ListViewItem In CType(Owner, frmDataLogger).ListView1.Items
            If lvi.SubItems(0).Text = sDisplayText Then
                Return CDbl(lvi.SubItems(6).Text)
            End If
        Next

    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cboTemplates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTemplates.SelectedIndexChanged
        'Load Template Gauge
        If cboTemplates.SelectedItem <> "" Then
            ' Loading replaces the whole preview, including any unsaved wizard edits.
            GaugeContainer1.Serializer.Load(Application.StartupPath & "\GaugeTemplates\" & cboTemplates.Text & ".xml")
            ' The margins fit the container inside the preview group box. That size later becomes
            ' the widget size through cmdAdd_Click.
            GaugeContainer1.Height = Me.groupboxTemplatePreview.Height - 20
            GaugeContainer1.Width = Me.groupboxTemplatePreview.Width - 12

            GaugeContainer1.Visible = True
            LoadDataItemsListView()
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that wiz_Closed runs after both creating and editing. The wizard
    ''' edits GaugeContainer1 directly.
    ''' </summary>
    Private WithEvents wiz As DundasGaugeWizardForm
    Private Sub cmdCreateNewTemplate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles cmdCreateNewTemplate.LinkClicked

        wiz = New DundasGaugeWizardForm
        wiz.SetGaugeControl(GaugeContainer1, False)
        wiz.Show()
    End Sub

    ''' <summary>
    ''' Runs after both creating and editing, so an edited template must be saved again or its
    ''' changes stay only in the preview.
    ''' </summary>
    Private Sub wiz_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles wiz.Closed

        'Wizard is closed, Save the Template
TrySaveTemplate:
        Dim sfDataPath As SaveFileDialog = New SaveFileDialog
        sfDataPath.Title = "Save Gauge Template As..."
        sfDataPath.InitialDirectory = Application.StartupPath & "\GaugeTemplates\"
        sfDataPath.Filter = "Gauge Templates (*.xml)|*.xml"
        sfDataPath.OverwritePrompt = True

        If sfDataPath.ShowDialog = DialogResult.OK Then
            ' Only the chosen file name is used, so choosing Other\Fuel.xml still writes
            ' GaugeTemplates\Fuel.xml. The dialog's overwrite prompt checks the chosen folder, not
            ' this target.
            GaugeContainer1.Serializer.Save(Application.StartupPath & "\GaugeTemplates\" & System.IO.Path.GetFileNameWithoutExtension(sfDataPath.FileName) & ".xml")
            ' Reselecting the saved name raises SelectedIndexChanged, which reloads the template
            ' from the file just written.
            LoadTemplateCombo(System.IO.Path.GetFileNameWithoutExtension(sfDataPath.FileName))
            LoadDataItemsListView()
            sfDataPath.Dispose()
        Else
            sfDataPath.Dispose()
            ' Answering No shows the save dialog again. Answering Yes saves nothing, but the
            ' preview keeps the wizard's changes, and the data item menu is rebuilt for them.
            If MessageBox.Show("Are you sure you wish to cancel this template?", "Cancel template", MessageBoxButtons.YesNo) = DialogResult.No Then
                ' Each retry builds a new dialog, since the previous one was disposed.
                GoTo TrySaveTemplate
            End If
            LoadDataItemsListView()
        End If

    End Sub

    Private Sub cmdEditTemplate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles cmdEditTemplate.LinkClicked
        ' Editing works on the template already loaded into the preview, so a selection must exist
        ' first.
        If cboTemplates.SelectedItem = "" Then
            MessageBox.Show("Please select a Template to edit.")
            cboTemplates.Focus()
            Exit Sub
        End If

        wiz = New DundasGaugeWizardForm
        wiz.SetGaugeControl(GaugeContainer1, True)
        wiz.Show()
    End Sub

    Private Sub cmdOpenFolder_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles cmdOpenFolder.LinkClicked
        ' Opens the folder in the shell so template files can be managed by hand. The combo is not
        ' refreshed afterwards.
        System.Diagnostics.Process.Start(Application.StartupPath & "\GaugeTemplates\")
    End Sub

End Class
