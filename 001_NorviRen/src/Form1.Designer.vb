<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Indent = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Outdent = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Comment = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Uncomment = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_TabsToSpaces = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SpacesToTabs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Go = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_HistoryBack = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_HistoryForward = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_NextOccurrence = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Declaration = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel_Tools = New System.Windows.Forms.Panel()
        Me.Label_Lines = New System.Windows.Forms.Label()
        Me.Label_Zoom = New System.Windows.Forms.Label()
        Me.tkbar_Zoom = New System.Windows.Forms.TrackBar()
        Me.Label_Transparency = New System.Windows.Forms.Label()
        Me.tkbar_Transparency = New System.Windows.Forms.TrackBar()
        Me.RTB = New NorviRen.SyntaxRichTextBox()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel_Tools.SuspendLayout()
        CType(Me.tkbar_Zoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tkbar_Transparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_File, Me.menu_Edit, Me.menu_Go})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'menu_File
        '
        Me.menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_Open, Me.menu_Save, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Options, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Exit})
        Me.menu_File.Text = "&File"
        Me.menu_Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.menu_Open.Text = "&Open..."
        ' Ctrl+S saves only when the options say so: Form1_KeyDown.
        Me.menu_Save.ShortcutKeyDisplayString = "Ctrl+S"
        Me.menu_Save.Text = "&Save"
        Me.menu_Options.Text = "O&ptions..."
        Me.menu_Exit.Text = "E&xit"
        '
        'menu_Edit
        '
        Me.menu_Edit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_Undo, Me.menu_Redo, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Cut, Me.menu_Copy, Me.menu_Paste, Me.menu_Delete, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Indent, Me.menu_Outdent, Me.menu_Comment, Me.menu_Uncomment, New System.Windows.Forms.ToolStripSeparator(), Me.menu_TabsToSpaces, Me.menu_SpacesToTabs})
        Me.menu_Edit.Text = "&Edit"
        Me.menu_Undo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.menu_Undo.Text = "&Undo"
        Me.menu_Redo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.menu_Redo.Text = "&Redo"
        Me.menu_Cut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.menu_Cut.Text = "Cu&t"
        Me.menu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menu_Copy.Text = "&Copy"
        Me.menu_Paste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.menu_Paste.Text = "&Paste"
        Me.menu_Delete.Text = "&Delete"
        ' Tab and Shift+Tab on a selection are handled by the editor itself.
        Me.menu_Indent.ShortcutKeyDisplayString = "Tab"
        Me.menu_Indent.Text = "&Indent"
        Me.menu_Outdent.ShortcutKeyDisplayString = "Shift+Tab"
        Me.menu_Outdent.Text = "&Outdent"
        Me.menu_Comment.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.menu_Comment.Text = "Co&mment"
        Me.menu_Uncomment.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.menu_Uncomment.Text = "U&ncomment"
        Me.menu_TabsToSpaces.Text = "Tabs to spaces"
        Me.menu_SpacesToTabs.Text = "Spaces to tabs"
        '
        'menu_Go
        '
        Me.menu_Go.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_HistoryBack, Me.menu_HistoryForward, New System.Windows.Forms.ToolStripSeparator(), Me.menu_NextOccurrence, Me.menu_Declaration})
        Me.menu_Go.Text = "&Go"
        Me.menu_HistoryBack.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Left), System.Windows.Forms.Keys)
        Me.menu_HistoryBack.Text = "&Back"
        Me.menu_HistoryForward.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Right), System.Windows.Forms.Keys)
        Me.menu_HistoryForward.Text = "&Forward"
        Me.menu_NextOccurrence.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.menu_NextOccurrence.Text = "&Next occurrence"
        Me.menu_Declaration.ShortcutKeys = System.Windows.Forms.Keys.F12
        Me.menu_Declaration.Text = "Go to &declaration"
        '
        'Panel_Tools
        '
        Me.Panel_Tools.Controls.Add(Me.Label_Lines)
        Me.Panel_Tools.Controls.Add(Me.Label_Zoom)
        Me.Panel_Tools.Controls.Add(Me.tkbar_Zoom)
        Me.Panel_Tools.Controls.Add(Me.Label_Transparency)
        Me.Panel_Tools.Controls.Add(Me.tkbar_Transparency)
        Me.Panel_Tools.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_Tools.Name = "Panel_Tools"
        Me.Panel_Tools.Size = New System.Drawing.Size(800, 34)
        '
        'Label_Lines
        '
        Me.Label_Lines.Location = New System.Drawing.Point(6, 9)
        Me.Label_Lines.Name = "Label_Lines"
        Me.Label_Lines.Size = New System.Drawing.Size(260, 18)
        '
        'Label_Zoom
        '
        Me.Label_Zoom.Location = New System.Drawing.Point(280, 9)
        Me.Label_Zoom.Size = New System.Drawing.Size(45, 18)
        Me.Label_Zoom.Text = "Zoom"
        '
        'tkbar_Zoom: the editor's zoom in tenths
        '
        Me.tkbar_Zoom.AutoSize = False
        Me.tkbar_Zoom.Location = New System.Drawing.Point(325, 4)
        Me.tkbar_Zoom.Maximum = 40
        Me.tkbar_Zoom.Minimum = 5
        Me.tkbar_Zoom.Name = "tkbar_Zoom"
        Me.tkbar_Zoom.Size = New System.Drawing.Size(150, 28)
        Me.tkbar_Zoom.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tkbar_Zoom.Value = 8
        '
        'Label_Transparency
        '
        Me.Label_Transparency.Location = New System.Drawing.Point(490, 9)
        Me.Label_Transparency.Size = New System.Drawing.Size(90, 18)
        Me.Label_Transparency.Text = "Transparency"
        '
        'tkbar_Transparency: the window's opacity in percent
        '
        Me.tkbar_Transparency.AutoSize = False
        Me.tkbar_Transparency.Location = New System.Drawing.Point(580, 4)
        Me.tkbar_Transparency.Maximum = 100
        Me.tkbar_Transparency.Minimum = 20
        Me.tkbar_Transparency.Name = "tkbar_Transparency"
        Me.tkbar_Transparency.Size = New System.Drawing.Size(150, 28)
        Me.tkbar_Transparency.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tkbar_Transparency.Value = 100
        '
        'RTB
        '
        Me.RTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTB.Name = "RTB"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 560)
        Me.Controls.Add(Me.RTB)
        Me.Controls.Add(Me.Panel_Tools)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel_Tools.ResumeLayout(False)
        CType(Me.tkbar_Zoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tkbar_Transparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Indent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Outdent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Comment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Uncomment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_TabsToSpaces As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SpacesToTabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Go As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_HistoryBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_HistoryForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_NextOccurrence As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Declaration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel_Tools As System.Windows.Forms.Panel
    Friend WithEvents Label_Lines As System.Windows.Forms.Label
    Friend WithEvents Label_Zoom As System.Windows.Forms.Label
    Friend WithEvents tkbar_Zoom As System.Windows.Forms.TrackBar
    Friend WithEvents Label_Transparency As System.Windows.Forms.Label
    Friend WithEvents tkbar_Transparency As System.Windows.Forms.TrackBar
    Friend WithEvents RTB As NorviRen.SyntaxRichTextBox
End Class
