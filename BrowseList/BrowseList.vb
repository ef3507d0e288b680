' Implements a Windows Forms user control that keeps a list of file or folder paths under a
' caption, with picture buttons to add, edit and delete entries. Adding opens either an open-file
' dialog or a folder browser, chosen by BrowseType, and dropped files are accepted too. Duplicates
' are skipped by an exact-match lookup, and each add, removal or edit raises ItemAdded,
' ItemRemoved or ItemChanged. Most public properties forward straight to the inner ListBox, the
' two caption labels or the dialogs. The control itself keeps only the caption style, outdent,
' browse type and two flags. Caption setters call Redraw to lay out the labels and panels, and
' Resize enforces a minimum size.
Imports System.ComponentModel

Public Class BrowseList
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Read only by PictureEdit_Click; paths added through the dialogs or by drag and drop are not
    ''' checked against this flag.
    ''' </summary>
    Private _verifySource As Boolean = True
    <DefaultValue(True), Description("If enabled, only existing paths will be accepted as input."), Category("Behavior")> _
    Public Property VerifySource() As Boolean
        Get
            Return _verifySource
        End Get
        Set(ByVal Value As Boolean)
            _verifySource = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as the edit button's Visible state, which WinForms reads back as False
    ''' while any parent is hidden. Resize reads it through this property to decide how much height
    ''' to reserve.
    ''' </summary>
    <DefaultValue(True), Description("Determines if the Edit option is available."), Category("Behavior")> _
Public Property EditEnabled() As Boolean
        Get
            Return PictureEdit.Visible
        End Get
        Set(ByVal Value As Boolean)
            PictureEdit.Visible = Value

            Redraw()
        End Set
    End Property

    ''' <summary>
    ''' The setter writes both dialogs so either browse type starts in the same place, but the
    ''' getter reports only the file dialog's value.
    ''' </summary>
    <DefaultValue(""), Description("Sets the initial directory for the file or folder browser dialog"), Category("Behavior")> _
Public Property InitialDirectoy() As String
        Get
            Return OpenFileDialog1.InitialDirectory
        End Get
        Set(ByVal Value As String)
            OpenFileDialog1.InitialDirectory = Value
            FolderBrowserDialog1.SelectedPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Each value selects which caption label is shown and how PanelTop and PanelIndent are sized;
    ''' see the three Draw methods.
    ''' </summary>
    Enum CaptionStyles
        Top
        Left
        OutDent
    End Enum
    Private _captionStyle As CaptionStyles = CaptionStyles.Top
    <DefaultValue(CaptionStyles.Top), Description("Describes where the caption label is positioned relative to the ListBox"), Category("Appearance")> _
    Public Property CaptionStyle() As CaptionStyles
        Get
            Return _captionStyle
        End Get
        Set(ByVal newCaptionStyle As CaptionStyles)
            ' The new style takes effect immediately because Redraw re-applies the label
            ' visibility and panel sizes for it.
            _captionStyle = newCaptionStyle

            Redraw()
        End Set
    End Property



    <DefaultValue(""), Description("The text value of the caption label"), Category("Appearance")> _
    Public Property Caption() As String
        Get
            ' Only LabelTop is read because the setter keeps both labels holding the same text.
            Return LabelTop.Text
        End Get

        Set(ByVal newCaption As String)
            LabelTop.Text = newCaption
            LabelLeft.Text = newCaption
            ' Redraw runs after the text changes so the panels are sized from the labels' current
            ' dimensions.
            Redraw()
        End Set
    End Property

    ''' <summary>
    ''' Used only by DrawOutDentStyle; in the Top and Left styles the value is kept but has no
    ''' effect until the style changes.
    ''' </summary>
    Private _outdent As Integer = 20
    <DefaultValue(20), Description("The amount of space the label is outdented from the ListBox, for Wizard 97 applications."), Category("Appearance")> _
    Public Property OutDent() As Integer
        Get
            Return _outdent
        End Get
        Set(ByVal newOutDent As Integer)
            _outdent = newOutDent
            Redraw()
        End Set
    End Property

    Enum BrowseTypes
        File
        Folder
    End Enum
    ''' <summary>
    ''' Decides which dialog PictureAdd opens, whether FileName returns anything, which existence
    ''' check an edit uses, and whether FilenameOnly applies to dropped files.
    ''' </summary>
    Private _browseType As BrowseTypes = BrowseTypes.Folder
    <Category("Behavior"), Description("Specifies the type of search to be done, file or folder."), _
           DefaultValue(BrowseTypes.Folder)> _
    Public Property BrowseType() As BrowseTypes
        Get
            Return _browseType
        End Get
        Set(ByVal newBrowseType As BrowseTypes)
            _browseType = newBrowseType
        End Set
    End Property

    <Description("If a path to a file is selected, this returns only the file name."), _
    Category("Appearance"), DefaultValue("")> _
    Public ReadOnly Property FileName() As String
        Get
            ' Returns "" in folder mode or when nothing is selected. Text is the inner list's
            ' text, so it reflects the selected entry.
            If _browseType = BrowseTypes.File And ListBox1.SelectedIndex > -1 Then

                If ListBox1.SelectedItem.IndexOf("\") > -1 Then
                    ' For "C:\Data\a.txt" the last backslash is at index 7, so the substring
                    ' starts at 8 and gives "a.txt".
                    Return Text.Substring(Text.LastIndexOf("\") + 1)
                End If
                ' An entry with no backslash, such as one added with FilenameOnly, is the name.
                Return Text
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Checked when the file dialog adds entries, and for drops only in file mode; existing entries
    ''' are not rewritten when it changes.
    ''' </summary>
    Private _filenameOnly As Boolean = False
    <Description("If set to true and in file mode, the text will reflect only the selected filename."), _
    DefaultValue(False), Category("Behavior")> _
    Public Property FilenameOnly() As Boolean
        Get
            Return _filenameOnly
        End Get
        Set(ByVal newFilenameOnly As Boolean)
            _filenameOnly = newFilenameOnly
        End Set
    End Property

    ''' <summary>
    ''' Central layout step called by every caption-related setter, so any new caption property
    ''' should call it as well.
    ''' </summary>
    Private Sub Redraw()
        Select Case _captionStyle
            Case CaptionStyles.Top
                DrawTopStyle()
            Case CaptionStyles.Left
                DrawLeftStyle()
            Case CaptionStyles.OutDent
                DrawOutDentStyle()
        End Select
    End Sub

    Private Sub DrawTopStyle()
        LabelLeft.Visible = False
        ' No indent in this style.
        PanelIndent.Width = 0

        LabelTop.Visible = True
        PanelTop.Height = LabelTop.Height
    End Sub

    Private Sub DrawOutDentStyle()
        LabelLeft.Visible = False
        ' The only place the OutDent value reaches the layout.
        PanelIndent.Width = _outdent

        LabelTop.Visible = True
        PanelTop.Height = LabelTop.Height
    End Sub

    Private Sub DrawLeftStyle()
        LabelTop.Visible = False
        ' The top panel collapses because the caption sits beside the list.
        PanelTop.Height = 0

        LabelLeft.Visible = True
        ' The indent is the label's width plus a 2-pixel gap; a 60-pixel label gives a 62-pixel
        ' indent.
        PanelIndent.Width = LabelLeft.Width + 2
    End Sub

#Region "BrowseList Override"

    <Description("The text value of the control."), DefaultValue(""), _
    Category("Appearance"), Browsable(False)> _
    Public Shadows Property Text() As String
        Get
            Return ListBox1.Text
        End Get
        Set(ByVal Value As String)
            ' Assigning Text to a ListBox selects the item whose text matches; it does not add an
            ' item.
            ListBox1.Text = Value
        End Set
    End Property

    <Category("Appearance"), _
    Description("The background color used to display text and graphics in the control.")> _
    Public Property TextBackColor() As System.Drawing.Color
        Get
            Return ListBox1.BackColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            ListBox1.BackColor = Value
        End Set
    End Property

    <DefaultValue(System.Windows.Forms.BorderStyle.Fixed3D), _
    Category("Appearance"), _
    Description("Indicates whether or not the edit control should have a border.")> _
    Public Shadows Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return ListBox1.BorderStyle
        End Get

        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            ' Only the inner list gets the border; the caption area is unaffected.
            ListBox1.BorderStyle = Value
        End Set
    End Property

    <DefaultValue(KnownColor.WindowText), _
    Category("Appearance"), _
    Description("The foreground color used to display text in the control.")> _
    Public Property TextForeColor() As System.Drawing.Color
        Get
            Return ListBox1.ForeColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            ListBox1.ForeColor = Value
        End Set
    End Property

#End Region

#Region "Caption Appearance Properties "

    <DefaultValue(KnownColor.WindowText), _
    Category("Appearance"), _
    Description("The foreground color used to display the caption.")> _
Public Property CaptionForeColor() As System.Drawing.Color
        Get
            ' Only LabelTop is read because the setter gives both labels the same color.
            Return LabelTop.ForeColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            LabelTop.ForeColor = Value
            LabelLeft.ForeColor = Value
        End Set
    End Property

#End Region

#Region "ListBox Appearance Properties"

    ''' <summary>
    ''' This and the other focus properties report the inner list's state, not the user control's
    ''' own.
    ''' </summary>
    <DefaultValue(True), _
    Category("Focus"), _
    Browsable(False), _
    Description("Checks if this control can receive the focus.")> _
    Public ReadOnly Property CanFocus() As Boolean
        Get
            Return ListBox1.CanFocus
        End Get
    End Property

    <DefaultValue(True), _
    Category("Focus"), _
    Browsable(False), _
    Description("Checks if this control can be selected.")> _
    Public ReadOnly Property CanSelect() As Boolean
        Get
            Return ListBox1.CanSelect
        End Get
    End Property

    <DefaultValue(False), _
    Category("Focus"), _
    Browsable(False), _
    Description("Determines if this control is currently capturing all mouse input.")> _
    Public Property Capture() As Boolean
        Get
            Return ListBox1.Capture
        End Get
        Set(ByVal newCapture As Boolean)
            ListBox1.Capture = newCapture
        End Set
    End Property

    <DefaultValue(False), _
    Browsable(False), _
    Description("Determines if this control or one if its children currently has the focus.")> _
    Public ReadOnly Property ContainsFocus() As Boolean
        Get
            Return ListBox1.ContainsFocus
        End Get
    End Property

    <Category("Behavior"), _
    Description("The shortcut menu to display when the user right-clicks the control.")> _
    Public Shadows Property ContextMenu() As System.Windows.Forms.ContextMenu
        Get
            Return ListBox1.ContextMenu
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenu)
            ' The menu is attached to the list only, so right-clicking the caption or the buttons
            ' does not show it.
            ListBox1.ContextMenu = Value
        End Set
    End Property

    <DefaultValue(False), _
    Browsable(False), _
    Description("Determines if this control has focus.")> _
    Public ReadOnly Property Focused() As Boolean
        Get
            Return ListBox1.Focused
        End Get
    End Property

    <Category("Appearance"), _
    Description("The font used to display text in the control.")> _
    Public Property TextFont() As Font
        Get
            Return ListBox1.Font
        End Get

        Set(ByVal Value As Font)
            ' Unlike CaptionFont, this does not call Redraw, because the layout depends only on
            ' label sizes.
            ListBox1.Font = Value
        End Set
    End Property

#End Region

#Region "Caption Focus Appearance Property"

    <Category("Appearance"), _
    Description("The font used to display the caption in the control.")> _
    Property CaptionFont() As Font
        Get
            Return LabelTop.Font
        End Get
        Set(ByVal newFont As Font)
            LabelTop.Font = newFont
            LabelLeft.Font = newFont
            ' A new font can change label sizes, so Redraw resizes the panels to match.
            Redraw()
        End Set
    End Property

#End Region

#Region "Dialog Appearance Properties"

    <DefaultValue(""), _
    Category("Appearance"), _
    Description("The title to display in the file dialog.")> _
    Public Property FileDialogTitle() As String
        Get
            Return OpenFileDialog1.Title
        End Get
        Set(ByVal newTitle As String)
            OpenFileDialog1.Title = newTitle
        End Set
    End Property

    <DefaultValue(""), _
    Category("Appearance"), _
    Description("The file filter for the file dialog.")> _
    Public Property FileDialogFilter() As String
        Get
            Return OpenFileDialog1.Filter
        End Get
        Set(ByVal newFilter As String)
            ' OpenFileDialog expects "description|pattern" pairs separated by "|" and rejects a
            ' malformed string with an ArgumentException.
            OpenFileDialog1.Filter = newFilter
        End Set
    End Property

    <DefaultValue(1), Category("Appearance"), _
    Description("The filter index of the filter to use in the file dialog.")> _
Public Property FileDialogFilterIndex() As Integer
        Get
            Return OpenFileDialog1.FilterIndex
        End Get
        Set(ByVal newFilterIndex As Integer)
            ' OpenFileDialog numbers filters from 1, so 1 selects the first description/pattern
            ' pair.
            OpenFileDialog1.FilterIndex = newFilterIndex
        End Set
    End Property

    <DefaultValue(""), _
    Category("Appearance"), _
    Description("The description displayed above the tree in the folder dialog box.")> _
    Public Property FolderDialogDescription() As String
        Get
            Return FolderBrowserDialog1.Description
        End Get
        Set(ByVal newDescription As String)
            FolderBrowserDialog1.Description = newDescription
        End Set
    End Property
#End Region

#Region "ListBox Behavior Properties"
    <Category("Behavior"), _
    Description("The height, in pixels, of items in a fixed-height owner-draw list box.")> _
    Public Property ItemHeight() As Integer
        Get
            Return ListBox1.ItemHeight
        End Get
        Set(ByVal Value As Integer)
            ListBox1.ItemHeight = Value
        End Set
    End Property

    <Description("The items in the list box."), _
    Category("Data")> _
    Public ReadOnly Property Items() As System.Windows.Forms.ListBox.ObjectCollection
        Get
            ' This is the live collection. Entries added or removed through it skip the duplicate
            ' check and raise none of the custom events.
            Return ListBox1.Items
        End Get
    End Property

    <Category("Behavior"), _
    Description("Indicates if the list box should always have a scroll bar present, regardless of how many items are in it.")> _
    Public Property ScrollAlwaysVisible() As Boolean
        Get
            Return ListBox1.ScrollAlwaysVisible
        End Get
        Set(ByVal Value As Boolean)
            ListBox1.ScrollAlwaysVisible = Value
        End Set
    End Property

    <Description("Retrieves the index of the first selection in the list box, or -1 if there is no selection."), _
    Browsable(False)> _
    Public Property SelectedIndex() As Integer
        Get
            ' -1 means no selection, which also disables FileName and the edit button.
            Return ListBox1.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ListBox1.SelectedIndex = Value
        End Set
    End Property

    <Description("A collection of indexes for the currently selected items in the list box."), _
    Browsable(False)> _
    Public ReadOnly Property SelectedIndices() As System.Windows.Forms.ListBox.SelectedIndexCollection
        Get
            Return ListBox1.SelectedIndices
        End Get
    End Property

    <Description("The currently selected item in the list box, or null."), _
    Browsable(False)> _
    Public Property SelectedItem() As Object
        Get
            Return ListBox1.SelectedItem
        End Get
        Set(ByVal Value As Object)
            ListBox1.SelectedItem = Value
        End Set
    End Property

    <Description("A collection of currently selected items."), _
    Browsable(False)> _
    Public ReadOnly Property SelectedItems() As System.Windows.Forms.ListBox.SelectedObjectCollection
        Get
            Return ListBox1.SelectedItems
        End Get
    End Property

    <Category("Behavior"), _
    Description("Indicates if the list box is to be single-select, multi-select, or unselectable.")> _
    Public Property SelectionMode() As System.Windows.Forms.SelectionMode
        Get
            Return ListBox1.SelectionMode
        End Get
        Set(ByVal Value As System.Windows.Forms.SelectionMode)
            ' With SelectionMode.None nothing can be selected, so the delete and edit buttons do
            ' nothing.
            ListBox1.SelectionMode = Value
        End Set
    End Property

    <Category("Behavior"), _
    Description("Controls whether the list is sorted.")> _
    Public Property Sorted() As Boolean
        Get
            Return ListBox1.Sorted
        End Get
        Set(ByVal Value As Boolean)
            ListBox1.Sorted = Value
        End Set
    End Property

    <Description("The index of the first visible item in the list box."), _
    Browsable(False)> _
    Public Property TopIndex() As Integer
        Get
            Return ListBox1.TopIndex
        End Get
        Set(ByVal Value As Integer)
            ListBox1.TopIndex = Value
        End Set
    End Property

    <Category("Data"), _
    Description("Indicates the actual value of the currently selected item.  " & _
    "Setting it will cause the item who's actual value is equal to become selected."), _
    Browsable(False)> _
    Public Property SelectedValue() As Object
        Get
            Return ListBox1.SelectedValue
        End Get
        Set(ByVal Value As Object)
            ListBox1.SelectedValue = Value
        End Set
    End Property

#End Region

#Region "File Dialog Behavior Properties"
    <Category("Behavior"), DefaultValue(False), _
    Description("Indicates if the file browser dialog will allow multiple items to be selected at one time.")> _
Public Property MultiSelect() As Boolean
        Get
            Return OpenFileDialog1.Multiselect
        End Get
        Set(ByVal newMultiselect As Boolean)
            ' Affects only the file dialog. Whether several list entries can be selected is set
            ' separately by SelectionMode.
            OpenFileDialog1.Multiselect = newMultiselect

        End Set
    End Property
#End Region

#Region "private Code"

    ''' <summary>
    ''' Opened by PictureAdd in file mode. FileNames holds every chosen path, or just one when
    ''' MultiSelect is off.
    ''' </summary>
    Private Sub BrowseForFile()
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then

            ' FindStringExact matches whole entries case-insensitively, so only a path already
            ' listed is not added again. For example, with "C:\Data\Logs" in the list, picking
            ' "C:\Data" still adds it. With MultiSelect, each chosen file is taken in turn.
            For Each chosenFile As String In OpenFileDialog1.FileNames
                If ListBox1.FindStringExact(chosenFile) = -1 Then
                    If FilenameOnly Then
                        ListBox1.Items.Add( _
                        chosenFile.Substring(chosenFile.LastIndexOf("\") + 1))

                        ' Raised once for each entry actually added, so picking three new files
                        ' raises it three times.
                        RaiseEvent ItemAdded(Me, System.EventArgs.Empty)
                    Else
                        ListBox1.Items.Add(chosenFile)

                        RaiseEvent ItemAdded(Me, System.EventArgs.Empty)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Opened by PictureAdd in folder mode. The dialog keeps SelectedPath, so the next browse
    ''' starts at the last folder chosen.
    ''' </summary>
    Private Sub BrowseForFolder()

        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            ' Only one folder can be picked at a time, so at most one entry and one ItemAdded
            ' result.
            If ListBox1.FindStringExact(FolderBrowserDialog1.SelectedPath) = -1 Then
                ListBox1.Items.Add(FolderBrowserDialog1.SelectedPath)

                RaiseEvent ItemAdded(Me, System.EventArgs.Empty)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Enforces a minimum size by enlarging the control when it gets too small. The assignment
    ''' raises Resize again, and that second pass finds the size already satisfied.
    ''' </summary>
    Private Sub BrowseList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Resize

        ' The number of button-height rows to reserve: four when the edit button is shown,
        ' otherwise three.
        Dim numShown As Integer

        If EditEnabled Then
            numShown = 4
        Else
            numShown = 3
        End If

        If _captionStyle = CaptionStyles.Left Then
            If Me.Width < LabelLeft.Width + PictureAdd.Width Then _
                    Me.Width = LabelLeft.Width + PictureAdd.Width

            ' In the Left style no top label is added. With 20-pixel buttons and editing enabled,
            ' the minimum height is 20*4+4 = 84.
            If Me.Height < PictureAdd.Height * numShown + 4 Then _
                    Me.Height = PictureAdd.Height * numShown + 4
        Else
            If Me.Width < LabelTop.Width + PictureAdd.Width Then _
                Me.Width = LabelTop.Width + PictureAdd.Width

            ' In the other styles the top label's height is added. A 13-pixel label with the same
            ' buttons gives 13+84 = 97.
            If Me.Height < LabelTop.Height + PictureAdd.Height * numShown + 4 Then _
                Me.Height = LabelTop.Height + PictureAdd.Height * numShown + 4
        End If

    End Sub

    Private Sub PictureAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles PictureAdd.Click
        ' BrowseType is checked on every click, so changing it at run time switches dialogs
        ' immediately.
        If _browseType = BrowseTypes.File Then
            BrowseForFile()
        Else
            BrowseForFolder()
        End If
    End Sub

    Private Sub PictureDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles PictureDelete.Click
        ' Each pass removes the current first selection, and the loop ends when none is left. With
        ' three items selected, three are removed and ItemRemoved is raised three times, each time
        ' with the click's own arguments.
        While ListBox1.SelectedItems.Count > 0
            ListBox1.Items.Remove(ListBox1.SelectedItem)
            RaiseEvent ItemRemoved(Me, e)
        End While
    End Sub

    ''' <summary>
    ''' Edits the first selected entry in place through an input box, after optional existence
    ''' checks.
    ''' </summary>
    Private Sub PictureEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles PictureEdit.Click
        Dim newFilename As String
        If ListBox1.SelectedIndex > -1 Then
            ' InputBox returns "" when Cancel is pressed, so cancelling and clearing the text are
            ' treated the same by the next test.
            newFilename = InputBox("Please edit the path below as neccessary.", "Edit Path", ListBox1.SelectedItem)

            If Not newFilename = "" Then
                ' The same whole-entry match applies here. Confirming the box without changing the
                ' text finds the item itself, so nothing is written and ItemChanged is not raised.
                If ListBox1.FindStringExact(newFilename) = -1 Then
                    ' With verification on, a path that does not exist is rejected with a message
                    ' and the entry stays unchanged.
                    If _verifySource = True Then
                        If _browseType = BrowseTypes.File Then
                            If IO.File.Exists(newFilename) Then
                                ' Assigning by index replaces the entry's text at its current
                                ' position rather than removing and re-adding it.
                                ListBox1.Items(ListBox1.SelectedIndex) = newFilename
                                RaiseEvent ItemChanged(Me, e)
                            Else
                                MsgBox("The file (" & newFilename & ") does not exist. No changes have been made.", _
                                MsgBoxStyle.Exclamation, "File Does Not Exist")
                            End If
                        Else
                            If IO.Directory.Exists(newFilename) Then
                                ListBox1.Items(ListBox1.SelectedIndex) = newFilename
                                RaiseEvent ItemChanged(Me, e)
                            Else
                                MsgBox("The folder (" & newFilename & ") does not exist. No changes have been made.", _
                                    MsgBoxStyle.Exclamation, "Folder Does Not Exist")

                            End If
                        End If
                    Else
                        ' With verification off, any non-empty text that is not already listed is
                        ' accepted unchecked.
                        ListBox1.Items(ListBox1.SelectedIndex) = newFilename
                        RaiseEvent ItemChanged(Me, e)
                    End If
                End If
            End If
        End If
    End Sub

#Region "Custom BrowseList Events"

    ''' <summary>
    ''' The next three events always pass this control as sender and are raised only by the buttons,
    ''' the dialogs and drops, never by changes made through Items.
    ''' </summary>
    Public Event ItemAdded(ByVal sender As Object, ByVal ev As System.EventArgs)

    Public Event ItemRemoved(ByVal sender As Object, ByVal ev As System.EventArgs)

    Public Event ItemChanged(ByVal sender As Object, ByVal ev As System.EventArgs)

#End Region

#Region "Underlying ListBox Events"
    ''' <summary>
    ''' These relay the inner list's events with this control as sender, so handlers never see the
    ''' inner ListBox.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal ev As System.EventArgs)

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal ev As System.EventArgs)

    Public Event SelectedValueChanged(ByVal sender As Object, ByVal ev As System.EventArgs)

    Private Sub ListBox1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragDrop
        ' The same text as DataFormats.FileDrop, the format DragEnter checks before a drop is
        ' allowed.
        Const dataFormat = "FileDrop"
        ' A file drop supplies an array of full paths, one per dropped file or folder.
        Dim data As String() = CType(e.Data.GetData(dataFormat, False), String())

        ' Files and folders are both accepted here whatever BrowseType is set to. The same rule
        ' skips paths already listed.
        For Each filename As String In data
            If ListBox1.FindStringExact(filename) = -1 Then
                ' FilenameOnly shortens a dropped path only in file mode. In folder mode full
                ' paths are kept even with the flag set.
                If FilenameOnly And BrowseType = BrowseTypes.File Then
                    ListBox1.Items.Add(filename.Substring(filename.LastIndexOf("\") + 1))

                    ' Here the drop's DragEventArgs is passed as the event argument, while the
                    ' dialog paths pass EventArgs.Empty.
                    RaiseEvent ItemAdded(Me, e)
                Else
                    ListBox1.Items.Add(filename)

                    RaiseEvent ItemAdded(Me, e)
                End If
            End If
        Next

    End Sub

    Private Sub ListBox1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragEnter

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Any effect other than None lets the drop go ahead. Data in any other format is
            ' refused here, so DragDrop only ever sees file drops.
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ListBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    Private Sub ListBox1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedValueChanged
        RaiseEvent SelectedValueChanged(Me, e)
    End Sub

#End Region

End Class
