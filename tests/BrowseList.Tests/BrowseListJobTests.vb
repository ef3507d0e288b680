Imports System.IO

''' <summary>
''' The BrowseList control hosted in a form, as the example does.
''' </summary>
Public Class BrowseListJobTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID in "N" format (no dashes) gives each test instance its own temporary folder, so runs
    ''' do not share files.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "bl" & Guid.NewGuid().ToString("N"))
    Private ReadOnly host As New Form
    Private WithEvents list As New Global.BrowseList.BrowseList
    Private ReadOnly events As New List(Of String)
    Private ReadOnly seen As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(root)
        list.Caption = "Sources"
        host.Controls.Add(list)
        ' Showing the host creates the control's windows before any test calls its private
        ' handlers or opens its dialogs.
        host.Show()
    End Sub

    ''' <summary>
    ''' xUnit disposes each test instance after its test runs, so every test starts with a fresh
    ''' form and folder, and the recursive delete removes whatever the test wrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        host.Close()
        Directory.Delete(root, True)
    End Sub

    Private Function Folder(ByVal name As String) As String
        ' CreateDirectory builds every missing level, so "data/logs" creates both data and logs
        ' and returns the full path of logs.
        Return Directory.CreateDirectory(Path.Combine(root, name)).FullName
    End Function

    Private Sub Added(ByVal sender As Object, ByVal e As EventArgs) Handles list.ItemAdded
        events.Add("added")
    End Sub

    Private Sub Removed(ByVal sender As Object, ByVal e As EventArgs) Handles list.ItemRemoved
        events.Add("removed")
    End Sub

    Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs) Handles list.ItemChanged
        events.Add("changed")
    End Sub

    Private Sub Drop(ByVal ParamArray paths() As String)
        ' Simulates a drag-and-drop by calling the control's private drop handler with a FileDrop
        ' data object that carries the given paths.
        CallPrivate(list, "ListBox1_DragDrop", Nothing, _
            New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
    End Sub

    Private Function Items() As String()
        ' Entries come back as strings in list order, so an array can be compared against them
        ' directly.
        Return list.Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub AddRemoveAndEditKeepTheListAndRaiseTheirEvents()
        Dim first As String = Folder("data/logs")
        list.InitialDirectoy = first
        ' With InitialDirectoy set, clicking OK in the browse dialog adds that folder.
        Answer(Sub() CallPrivate(list, "PictureAdd_Click", Nothing, EventArgs.Empty), Click("OK"))
        ' A parent of a listed folder is a path of its own.
        Dim parent As String = Path.Combine(root, "data")
        list.InitialDirectoy = parent
        Answer(Sub() CallPrivate(list, "PictureAdd_Click", Nothing, EventArgs.Empty), Click("OK"))
        ' The expected list shows that b.txt is accepted although it was never created, and that
        ' the duplicate first is not added a second time; this gives the third "added" event.
        Drop(Path.Combine(root, "b.txt"), first)
        Assert.Equal({first, parent, Path.Combine(root, "b.txt")}, Items())

        list.SelectedIndex = 0
        Dim missing As String = Path.Combine(root, "missing")
        ' While verification is on, editing to a folder that does not exist shows a message box
        ' and leaves the entry unchanged, with no "changed" event.
        Answer(Sub() CallPrivate(list, "PictureEdit_Click", Nothing, EventArgs.Empty), Gui.Type(missing), Read(seen))
        Assert.Equal({"The folder (" & missing & ") does not exist. No changes have been made."}, seen)
        Dim other As String = Folder("other")
        Answer(Sub() CallPrivate(list, "PictureEdit_Click", Nothing, EventArgs.Empty), Gui.Type(other))
        Answer(Sub() CallPrivate(list, "PictureEdit_Click", Nothing, EventArgs.Empty), Gui.Type(root))
        ' With verification off, the missing path is accepted, which gives the third "changed"
        ' event after the edits to other and root.
        list.VerifySource = False
        list.SelectedIndex = 2
        Answer(Sub() CallPrivate(list, "PictureEdit_Click", Nothing, EventArgs.Empty), Gui.Type(missing))
        Assert.Equal({root, parent, missing}, Items())

        ' Delete removes the selected entry, which is still index 2, and each delete raises
        ' "removed".
        CallPrivate(list, "PictureDelete_Click", Nothing, EventArgs.Empty)
        Assert.Equal({root, parent}, Items())
        list.SelectedIndex = 0
        CallPrivate(list, "PictureDelete_Click", Nothing, EventArgs.Empty)
        Assert.Equal({parent}, Items())
        Assert.Equal({"added", "added", "added", "changed", "changed", "changed", "removed", "removed"}, events)
    End Sub

    <Fact>
    Public Sub FileModeAddsEachChosenFileAndNamesTheSelectedEntry()
        Dim a As String = Path.Combine(root, "a.txt")
        Dim c As String = Path.Combine(root, "c.txt")
        File.WriteAllText(a, "a")
        File.WriteAllText(c, "c")
        list.BrowseType = Global.BrowseList.BrowseList.BrowseTypes.File
        list.MultiSelect = True
        list.InitialDirectoy = root
        Answer(Sub() CallPrivate(list, "PictureAdd_Click", Nothing, EventArgs.Empty), _
            Sub(dialog)
                ' The file-name box in the Open dialog is the editable combo box, not the
                ' drop-down list. Typing two quoted names there chooses both files because
                ' MultiSelect is on.
                Find(Of ComboBox)(dialog, Function(box) box.DropDownStyle <> ComboBoxStyle.DropDownList).Text = """a.txt"" ""c.txt"""
                Click("Open")(dialog)
            End Sub)
        Assert.Equal({a, c}, Items())

        list.FilenameOnly = True
        ' The dropped path does not need to exist. With FilenameOnly set, FileName for the
        ' selected entry gives only "b.txt".
        Drop("C:\data\b.txt")
        list.SelectedIndex = 2
        Assert.Equal("b.txt", list.FileName)
    End Sub

    <Fact>
    Public Sub CaptionStylesPlaceTheCaption()
        list.CaptionStyle = Global.BrowseList.BrowseList.CaptionStyles.Left
        ' The Left style shows the side label, collapses the top panel, and indents the list by
        ' the label width plus 2.
        Assert.True(Part(Of Label)(list, "LabelLeft").Visible)
        Assert.Equal(0, Part(Of Panel)(list, "PanelTop").Height)
        Assert.Equal(Part(Of Label)(list, "LabelLeft").Width + 2, Part(Of Panel)(list, "PanelIndent").Width)

        list.OutDent = 30
        list.CaptionStyle = Global.BrowseList.BrowseList.CaptionStyles.OutDent
        Assert.False(Part(Of Label)(list, "LabelLeft").Visible)
        ' The OutDent style hides the side label and sets the indent to exactly the OutDent value,
        ' here 30.
        Assert.Equal(30, Part(Of Panel)(list, "PanelIndent").Width)

        list.CaptionStyle = Global.BrowseList.BrowseList.CaptionStyles.Top
        ' The Top style removes the indent and sizes the top panel to the top label's height.
        Assert.Equal(0, Part(Of Panel)(list, "PanelIndent").Width)
        Assert.Equal(Part(Of Label)(list, "LabelTop").Height, Part(Of Panel)(list, "PanelTop").Height)
    End Sub
End Class
