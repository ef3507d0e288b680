<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class BrowseList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelIndent As System.Windows.Forms.Panel
    Friend WithEvents PanelPicture As System.Windows.Forms.Panel
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents PictureAdd As System.Windows.Forms.PictureBox
    Friend WithEvents PictureDelete As System.Windows.Forms.PictureBox
    Friend WithEvents PictureEdit As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LabelTop As System.Windows.Forms.Label
    Friend WithEvents LabelLeft As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BrowseList))
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.LabelTop = New System.Windows.Forms.Label
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.PanelPicture = New System.Windows.Forms.Panel
        Me.PictureEdit = New System.Windows.Forms.PictureBox
        Me.PictureDelete = New System.Windows.Forms.PictureBox
        Me.PictureAdd = New System.Windows.Forms.PictureBox
        Me.PanelIndent = New System.Windows.Forms.Panel
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.LabelLeft = New System.Windows.Forms.Label
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PanelPicture.SuspendLayout()
        Me.PanelIndent.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.LabelTop)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(288, 20)
        Me.PanelTop.TabIndex = 0
        '
        'LabelTop
        '
        Me.LabelTop.AutoSize = True
        Me.LabelTop.Location = New System.Drawing.Point(2, 2)
        Me.LabelTop.Name = "LabelTop"
        Me.LabelTop.Size = New System.Drawing.Size(43, 16)
        Me.LabelTop.TabIndex = 0
        Me.LabelTop.Text = "Caption"
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ListBox1)
        Me.PanelBottom.Controls.Add(Me.PanelPicture)
        Me.PanelBottom.Controls.Add(Me.PanelIndent)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(0, 20)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(288, 108)
        Me.PanelBottom.TabIndex = 1
        '
        'ListBox1
        '
        Me.ListBox1.AllowDrop = True
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 0)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(268, 108)
        Me.ListBox1.TabIndex = 2
        '
        'PanelPicture
        '
        Me.PanelPicture.Controls.Add(Me.PictureEdit)
        Me.PanelPicture.Controls.Add(Me.PictureDelete)
        Me.PanelPicture.Controls.Add(Me.PictureAdd)
        Me.PanelPicture.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelPicture.Location = New System.Drawing.Point(268, 0)
        Me.PanelPicture.Name = "PanelPicture"
        Me.PanelPicture.Size = New System.Drawing.Size(20, 108)
        Me.PanelPicture.TabIndex = 1
        '
        'PictureEdit
        '
        Me.PictureEdit.Image = CType(resources.GetObject("PictureEdit.Image"), System.Drawing.Image)
        Me.PictureEdit.Location = New System.Drawing.Point(2, 46)
        Me.PictureEdit.Name = "PictureEdit"
        Me.PictureEdit.Size = New System.Drawing.Size(16, 16)
        Me.PictureEdit.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureEdit.TabIndex = 2
        Me.PictureEdit.TabStop = False
        '
        'PictureDelete
        '
        Me.PictureDelete.Image = CType(resources.GetObject("PictureDelete.Image"), System.Drawing.Image)
        Me.PictureDelete.Location = New System.Drawing.Point(2, 24)
        Me.PictureDelete.Name = "PictureDelete"
        Me.PictureDelete.Size = New System.Drawing.Size(16, 16)
        Me.PictureDelete.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureDelete.TabIndex = 1
        Me.PictureDelete.TabStop = False
        '
        'PictureAdd
        '
        Me.PictureAdd.Image = CType(resources.GetObject("PictureAdd.Image"), System.Drawing.Image)
        Me.PictureAdd.Location = New System.Drawing.Point(2, 2)
        Me.PictureAdd.Name = "PictureAdd"
        Me.PictureAdd.Size = New System.Drawing.Size(16, 16)
        Me.PictureAdd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureAdd.TabIndex = 0
        Me.PictureAdd.TabStop = False
        '
        'PanelIndent
        '
        Me.PanelIndent.Controls.Add(Me.LabelLeft)
        Me.PanelIndent.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelIndent.Location = New System.Drawing.Point(0, 0)
        Me.PanelIndent.Name = "PanelIndent"
        Me.PanelIndent.Size = New System.Drawing.Size(0, 108)
        Me.PanelIndent.TabIndex = 0
        '
        'LabelLeft
        '
        Me.LabelLeft.AutoSize = True
        Me.LabelLeft.Location = New System.Drawing.Point(0, 3)
        Me.LabelLeft.Name = "LabelLeft"
        Me.LabelLeft.Size = New System.Drawing.Size(43, 16)
        Me.LabelLeft.TabIndex = 1
        Me.LabelLeft.Text = "Caption"
        Me.LabelLeft.Visible = False
        '
        'BrowseList
        '
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Name = "BrowseList"
        Me.Size = New System.Drawing.Size(288, 128)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelPicture.ResumeLayout(False)
        Me.PanelIndent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
