''' <summary>
''' Hosts a BrowseList of folders; the label below shows its ItemAdded, ItemRemoved and ItemChanged
''' events. The check box switches it to files.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Paths is declared WithEvents so that the Handles clauses below can bind to its ItemAdded,
    ''' ItemRemoved and ItemChanged events.
    ''' </summary>
    Public WithEvents Paths As New BrowseList.BrowseList
    Public ReadOnly Events As New Label
    Public WithEvents Files As New CheckBox

    Public Sub New()
        Text = "BrowseList example"
        ClientSize = New Size(420, 230)
        Paths.Caption = "Folders to back up"
        Paths.SetBounds(10, 10, 400, 150)
        Files.Text = "Files instead of folders"
        Files.SetBounds(10, 170, 200, 20)
        Events.SetBounds(10, 200, 400, 20)
        Controls.Add(Paths)
        Controls.Add(Files)
        Controls.Add(Events)
    End Sub

    Private Sub Files_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Files.CheckedChanged
        ' The check box state alone picks the browse type: checked gives File and unchecked goes
        ' back to Folder.
        If Files.Checked Then
            Paths.BrowseType = BrowseList.BrowseList.BrowseTypes.File
        Else
            Paths.BrowseType = BrowseList.BrowseList.BrowseTypes.Folder
        End If
    End Sub

    Private Sub Paths_ItemAdded(ByVal sender As Object, ByVal e As EventArgs) Handles Paths.ItemAdded
        ' The count is read inside the handler, so the label shows the list size as it stands when
        ' the event fires.
        Events.Text = "ItemAdded: " & Paths.Items.Count & " items"
    End Sub

    Private Sub Paths_ItemRemoved(ByVal sender As Object, ByVal e As EventArgs) Handles Paths.ItemRemoved
        Events.Text = "ItemRemoved: " & Paths.Items.Count & " items"
    End Sub

    Private Sub Paths_ItemChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Paths.ItemChanged
        ' The label names whichever entry is selected when the event fires.
        Events.Text = "ItemChanged: " & Paths.SelectedItem.ToString()
    End Sub

    ''' <summary>
    ''' Windows Forms runs the message loop, drag-and-drop and the common dialogs on a
    ''' single-threaded apartment thread.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub
End Class
