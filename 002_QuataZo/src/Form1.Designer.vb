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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_OpenImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SaveImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SaveSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_LoadSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SaveGCode = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel_Settings = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.btn_ViewVectorized = New System.Windows.Forms.CheckBox()
        Me.txt_RowsNumber = New QuataZo.NumericTextBox()
        Me.txt_WavesCount = New QuataZo.NumericTextBox()
        Me.txt_WavesSize = New QuataZo.NumericTextBox()
        Me.chk_HorizontalRows = New System.Windows.Forms.CheckBox()
        Me.chk_VerticalRows = New System.Windows.Forms.CheckBox()
        Me.txt_WhiteLevel = New QuataZo.NumericTextBox()
        Me.txt_MidLevel = New QuataZo.NumericTextBox()
        Me.txt_BlackLevel = New QuataZo.NumericTextBox()
        Me.txt_Width = New QuataZo.NumericTextBox()
        Me.txt_Height = New QuataZo.NumericTextBox()
        Me.chk_UseImageAspect = New System.Windows.Forms.CheckBox()
        Me.chk_UseImageSize = New System.Windows.Forms.CheckBox()
        Me.txt_PaperWidth = New QuataZo.NumericTextBox()
        Me.txt_PaperHeight = New QuataZo.NumericTextBox()
        Me.chk_CenterOnPaper = New System.Windows.Forms.CheckBox()
        Me.txt_Up = New QuataZo.NumericTextBox()
        Me.txt_Down = New QuataZo.NumericTextBox()
        Me.txt_ToolSize = New QuataZo.NumericTextBox()
        Me.txt_Feed = New QuataZo.NumericTextBox()
        Me.txt_Rapids = New QuataZo.NumericTextBox()
        Me.txt_Acceleration = New QuataZo.NumericTextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel_Settings.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_File})
        Me.menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_OpenImage, Me.menu_SaveImage, New System.Windows.Forms.ToolStripSeparator(), Me.menu_SaveSettings, Me.menu_LoadSettings, New System.Windows.Forms.ToolStripSeparator(), Me.menu_SaveGCode, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Exit})
        Me.menu_File.Text = "&File"
        Me.menu_OpenImage.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.menu_OpenImage.Text = "&Open image..."
        Me.menu_SaveImage.Text = "Save &image..."
        Me.menu_SaveSettings.Text = "Save &settings..."
        Me.menu_LoadSettings.Text = "&Load settings..."
        Me.menu_SaveGCode.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.menu_SaveGCode.Text = "Save &G-code..."
        Me.menu_Exit.Text = "E&xit"
        '
        'GroupBox1: the view
        '
        Me.btn_ViewVectorized.Appearance = System.Windows.Forms.Appearance.Button
        Me.btn_ViewVectorized.Checked = True
        Me.btn_ViewVectorized.Location = New System.Drawing.Point(10, 20)
        Me.btn_ViewVectorized.Size = New System.Drawing.Size(200, 26)
        Me.btn_ViewVectorized.Text = "View vectorized"
        Me.btn_ViewVectorized.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.GroupBox1.Controls.Add(Me.btn_ViewVectorized)
        Me.GroupBox1.Text = "View"
        Me.GroupBox1.Height = 56
        '
        'GroupBox2: the vectorization
        '
        Field(Me.GroupBox2, 0, "Rows", Me.txt_RowsNumber, "100")
        Field(Me.GroupBox2, 1, "Waves count", Me.txt_WavesCount, "250")
        Field(Me.GroupBox2, 2, "Waves size %", Me.txt_WavesSize, "100")
        Field(Me.GroupBox2, 3, "", Me.chk_HorizontalRows, "Horizontal rows")
        Field(Me.GroupBox2, 4, "", Me.chk_VerticalRows, "Vertical rows")
        Me.chk_HorizontalRows.Checked = True
        Me.GroupBox2.Text = "Vectorize"
        '
        'GroupBox3: the grey levels
        '
        Field(Me.GroupBox3, 0, "White level", Me.txt_WhiteLevel, "240")
        Field(Me.GroupBox3, 1, "Mid level", Me.txt_MidLevel, "160")
        Field(Me.GroupBox3, 2, "Black level", Me.txt_BlackLevel, "40")
        Me.GroupBox3.Text = "Levels"
        '
        'GroupBox4: the size of the drawing, in millimetres
        '
        Field(Me.GroupBox4, 0, "Width", Me.txt_Width, "200")
        Field(Me.GroupBox4, 1, "Height", Me.txt_Height, "150")
        Field(Me.GroupBox4, 2, "", Me.chk_UseImageAspect, "Use image aspect")
        Field(Me.GroupBox4, 3, "", Me.chk_UseImageSize, "Use image size")
        Field(Me.GroupBox4, 4, "Paper width", Me.txt_PaperWidth, "297")
        Field(Me.GroupBox4, 5, "Paper height", Me.txt_PaperHeight, "210")
        Field(Me.GroupBox4, 6, "", Me.chk_CenterOnPaper, "Center on paper")
        Me.GroupBox4.Text = "Size (mm)"
        '
        'GroupBox5: the G-code
        '
        Field(Me.GroupBox5, 0, "Up (Z mm)", Me.txt_Up, "5")
        Field(Me.GroupBox5, 1, "Down (Z mm)", Me.txt_Down, "-1")
        Field(Me.GroupBox5, 2, "Tool size (mm)", Me.txt_ToolSize, "0.5")
        Field(Me.GroupBox5, 3, "Feed (mm/min)", Me.txt_Feed, "1000")
        Field(Me.GroupBox5, 4, "Rapids (mm/min)", Me.txt_Rapids, "3000")
        Field(Me.GroupBox5, 5, "Acceleration", Me.txt_Acceleration, "500")
        Me.GroupBox5.Text = "G-code"
        '
        'Panel_Settings
        '
        Me.Panel_Settings.AutoScroll = True
        Me.Panel_Settings.Controls.Add(Me.GroupBox5)
        Me.Panel_Settings.Controls.Add(Me.GroupBox4)
        Me.Panel_Settings.Controls.Add(Me.GroupBox3)
        Me.Panel_Settings.Controls.Add(Me.GroupBox2)
        Me.Panel_Settings.Controls.Add(Me.GroupBox1)
        Me.Panel_Settings.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel_Settings.Width = 250
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 640)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel_Settings)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel_Settings.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ' Puts a labelled box, or a check box, on row "row" of a group box, and grows the group to hold it.
    Private Sub Field(ByVal group As GroupBox, ByVal row As Integer, ByVal caption As String, ByVal box As Control, ByVal text As String)
        Dim y As Integer = 20 + row * 26
        If caption <> "" Then
            group.Controls.Add(New Label With {.Text = caption, .Location = New Point(10, y + 3), .Size = New Size(130, 18)})
            box.Location = New Point(145, y)
            box.Size = New Size(80, 20)
        Else
            box.Location = New Point(10, y)
            box.Size = New Size(200, 22)
        End If
        box.Text = text
        group.Controls.Add(box)
        group.Height = y + 34
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_OpenImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SaveImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SaveSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_LoadSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SaveGCode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel_Settings As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents btn_ViewVectorized As System.Windows.Forms.CheckBox
    Friend WithEvents txt_RowsNumber As QuataZo.NumericTextBox
    Friend WithEvents txt_WavesCount As QuataZo.NumericTextBox
    Friend WithEvents txt_WavesSize As QuataZo.NumericTextBox
    Friend WithEvents chk_HorizontalRows As System.Windows.Forms.CheckBox
    Friend WithEvents chk_VerticalRows As System.Windows.Forms.CheckBox
    Friend WithEvents txt_WhiteLevel As QuataZo.NumericTextBox
    Friend WithEvents txt_MidLevel As QuataZo.NumericTextBox
    Friend WithEvents txt_BlackLevel As QuataZo.NumericTextBox
    Friend WithEvents txt_Width As QuataZo.NumericTextBox
    Friend WithEvents txt_Height As QuataZo.NumericTextBox
    Friend WithEvents chk_UseImageAspect As System.Windows.Forms.CheckBox
    Friend WithEvents chk_UseImageSize As System.Windows.Forms.CheckBox
    Friend WithEvents txt_PaperWidth As QuataZo.NumericTextBox
    Friend WithEvents txt_PaperHeight As QuataZo.NumericTextBox
    Friend WithEvents chk_CenterOnPaper As System.Windows.Forms.CheckBox
    Friend WithEvents txt_Up As QuataZo.NumericTextBox
    Friend WithEvents txt_Down As QuataZo.NumericTextBox
    Friend WithEvents txt_ToolSize As QuataZo.NumericTextBox
    Friend WithEvents txt_Feed As QuataZo.NumericTextBox
    Friend WithEvents txt_Rapids As QuataZo.NumericTextBox
    Friend WithEvents txt_Acceleration As QuataZo.NumericTextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
