<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Options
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Options))
        Me.MenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuStrip_DeleteSelectedWatches = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStrip_DeleteAllWatches = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cb_SaveMethod4 = New System.Windows.Forms.CheckBox()
        Me.cb_SaveMethod3 = New System.Windows.Forms.CheckBox()
        Me.cb_SaveMethod2 = New System.Windows.Forms.CheckBox()
        Me.cb_SaveMethod1 = New System.Windows.Forms.CheckBox()
        Me.chk_EditKeywordsFile = New System.Windows.Forms.CheckBox()
        Me.cb_SaveMethod5 = New System.Windows.Forms.CheckBox()
        Me.MenuStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuStrip_DeleteSelectedWatches, Me.ToolStripSeparator6, Me.MenuStrip_DeleteAllWatches})
        Me.MenuStrip.Name = "ContextMenuStrip1"
        Me.MenuStrip.Size = New System.Drawing.Size(335, 70)
        '
        'MenuStrip_DeleteSelectedWatches
        '
        Me.MenuStrip_DeleteSelectedWatches.Image = CType(resources.GetObject("MenuStrip_DeleteSelectedWatches.Image"), System.Drawing.Image)
        Me.MenuStrip_DeleteSelectedWatches.Name = "MenuStrip_DeleteSelectedWatches"
        Me.MenuStrip_DeleteSelectedWatches.Size = New System.Drawing.Size(334, 30)
        Me.MenuStrip_DeleteSelectedWatches.Text = "Delete selected watches (DEL)"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(331, 6)
        '
        'MenuStrip_DeleteAllWatches
        '
        Me.MenuStrip_DeleteAllWatches.Image = CType(resources.GetObject("MenuStrip_DeleteAllWatches.Image"), System.Drawing.Image)
        Me.MenuStrip_DeleteAllWatches.Name = "MenuStrip_DeleteAllWatches"
        Me.MenuStrip_DeleteAllWatches.Size = New System.Drawing.Size(334, 30)
        Me.MenuStrip_DeleteAllWatches.Text = "Delete all watches"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cb_SaveMethod5)
        Me.GroupBox1.Controls.Add(Me.cb_SaveMethod4)
        Me.GroupBox1.Controls.Add(Me.cb_SaveMethod3)
        Me.GroupBox1.Controls.Add(Me.cb_SaveMethod2)
        Me.GroupBox1.Controls.Add(Me.cb_SaveMethod1)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(10, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(359, 150)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Autosave options"
        '
        'cb_SaveMethod4
        '
        Me.cb_SaveMethod4.AutoSize = True
        Me.cb_SaveMethod4.Location = New System.Drawing.Point(15, 96)
        Me.cb_SaveMethod4.Name = "cb_SaveMethod4"
        Me.cb_SaveMethod4.Size = New System.Drawing.Size(261, 22)
        Me.cb_SaveMethod4.TabIndex = 19
        Me.cb_SaveMethod4.Text = "Save when ""CTRL"" + ""S"" is pressed"
        Me.cb_SaveMethod4.UseVisualStyleBackColor = True
        '
        'cb_SaveMethod3
        '
        Me.cb_SaveMethod3.AutoSize = True
        Me.cb_SaveMethod3.Location = New System.Drawing.Point(15, 72)
        Me.cb_SaveMethod3.Name = "cb_SaveMethod3"
        Me.cb_SaveMethod3.Size = New System.Drawing.Size(242, 22)
        Me.cb_SaveMethod3.TabIndex = 18
        Me.cb_SaveMethod3.Text = "Save when the editor loses focus"
        Me.cb_SaveMethod3.UseVisualStyleBackColor = True
        '
        'cb_SaveMethod2
        '
        Me.cb_SaveMethod2.AutoSize = True
        Me.cb_SaveMethod2.Location = New System.Drawing.Point(15, 48)
        Me.cb_SaveMethod2.Name = "cb_SaveMethod2"
        Me.cb_SaveMethod2.Size = New System.Drawing.Size(331, 22)
        Me.cb_SaveMethod2.TabIndex = 17
        Me.cb_SaveMethod2.Text = "Save when the cursor is moved to another line"
        Me.cb_SaveMethod2.UseVisualStyleBackColor = True
        '
        'cb_SaveMethod1
        '
        Me.cb_SaveMethod1.AutoSize = True
        Me.cb_SaveMethod1.Location = New System.Drawing.Point(15, 24)
        Me.cb_SaveMethod1.Name = "cb_SaveMethod1"
        Me.cb_SaveMethod1.Size = New System.Drawing.Size(265, 22)
        Me.cb_SaveMethod1.TabIndex = 16
        Me.cb_SaveMethod1.Text = "Save immediately after each change"
        Me.cb_SaveMethod1.UseVisualStyleBackColor = True
        '
        'chk_EditKeywordsFile
        '
        Me.chk_EditKeywordsFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_EditKeywordsFile.Appearance = System.Windows.Forms.Appearance.Button
        Me.chk_EditKeywordsFile.AutoCheck = False
        Me.chk_EditKeywordsFile.BackColor = System.Drawing.Color.Transparent
        Me.chk_EditKeywordsFile.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chk_EditKeywordsFile.FlatAppearance.CheckedBackColor = System.Drawing.Color.Orange
        Me.chk_EditKeywordsFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chk_EditKeywordsFile.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_EditKeywordsFile.ForeColor = System.Drawing.Color.Black
        Me.chk_EditKeywordsFile.Image = CType(resources.GetObject("chk_EditKeywordsFile.Image"), System.Drawing.Image)
        Me.chk_EditKeywordsFile.Location = New System.Drawing.Point(11, 166)
        Me.chk_EditKeywordsFile.Name = "chk_EditKeywordsFile"
        Me.chk_EditKeywordsFile.Size = New System.Drawing.Size(162, 25)
        Me.chk_EditKeywordsFile.TabIndex = 230
        Me.chk_EditKeywordsFile.Text = "Edit Keywords File"
        Me.chk_EditKeywordsFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chk_EditKeywordsFile.UseVisualStyleBackColor = False
        '
        'cb_SaveMethod5
        '
        Me.cb_SaveMethod5.AutoSize = True
        Me.cb_SaveMethod5.Checked = True
        Me.cb_SaveMethod5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb_SaveMethod5.Location = New System.Drawing.Point(15, 120)
        Me.cb_SaveMethod5.Name = "cb_SaveMethod5"
        Me.cb_SaveMethod5.Size = New System.Drawing.Size(257, 22)
        Me.cb_SaveMethod5.TabIndex = 21
        Me.cb_SaveMethod5.Text = "Save when this application is closing"
        Me.cb_SaveMethod5.UseVisualStyleBackColor = True
        '
        'Form_Options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LemonChiffon
        Me.ClientSize = New System.Drawing.Size(377, 201)
        Me.Controls.Add(Me.chk_EditKeywordsFile)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Options"
        Me.Opacity = 0R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form Options"
        Me.MenuStrip.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuStrip_DeleteSelectedWatches As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuStrip_DeleteAllWatches As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cb_SaveMethod1 As System.Windows.Forms.CheckBox
    Friend WithEvents cb_SaveMethod4 As System.Windows.Forms.CheckBox
    Friend WithEvents cb_SaveMethod3 As System.Windows.Forms.CheckBox
    Friend WithEvents cb_SaveMethod2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk_EditKeywordsFile As System.Windows.Forms.CheckBox
    Friend WithEvents cb_SaveMethod5 As System.Windows.Forms.CheckBox
End Class
