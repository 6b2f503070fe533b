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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txt_DataList = New System.Windows.Forms.TextBox()
        Me.cmb_Regions = New System.Windows.Forms.ComboBox()
        Me.cmb_DataType = New System.Windows.Forms.ComboBox()
        Me.cmb_DataOrigin = New System.Windows.Forms.ComboBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbox_DataList = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chk_Sorted = New System.Windows.Forms.CheckBox()
        Me.lbl_NumNations = New System.Windows.Forms.Label()
        Me.numeric_NumNations = New System.Windows.Forms.NumericUpDown()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.chk_OriginalData = New System.Windows.Forms.CheckBox()
        Me.gbox_Graph = New System.Windows.Forms.GroupBox()
        Me.chk_LockScales = New System.Windows.Forms.CheckBox()
        Me.pbox_Graph = New System.Windows.Forms.PictureBox()
        Me.cmb_Province = New System.Windows.Forms.ComboBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuStrip1_HideSelectedNation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStrip1_ShowAllNations = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbox_DataList.SuspendLayout()
        CType(Me.numeric_NumNations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbox_Graph.SuspendLayout()
        CType(Me.pbox_Graph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txt_DataList
        '
        Me.txt_DataList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txt_DataList.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DataList.Location = New System.Drawing.Point(10, 22)
        Me.txt_DataList.Multiline = True
        Me.txt_DataList.Name = "txt_DataList"
        Me.txt_DataList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txt_DataList.Size = New System.Drawing.Size(791, 174)
        Me.txt_DataList.TabIndex = 3
        Me.txt_DataList.WordWrap = False
        '
        'cmb_Regions
        '
        Me.cmb_Regions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Regions.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Regions.FormattingEnabled = True
        Me.cmb_Regions.Location = New System.Drawing.Point(179, 9)
        Me.cmb_Regions.MaxDropDownItems = 25
        Me.cmb_Regions.Name = "cmb_Regions"
        Me.cmb_Regions.Size = New System.Drawing.Size(218, 25)
        Me.cmb_Regions.TabIndex = 4
        '
        'cmb_DataType
        '
        Me.cmb_DataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_DataType.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_DataType.FormattingEnabled = True
        Me.cmb_DataType.Location = New System.Drawing.Point(628, 9)
        Me.cmb_DataType.MaxDropDownItems = 25
        Me.cmb_DataType.Name = "cmb_DataType"
        Me.cmb_DataType.Size = New System.Drawing.Size(187, 25)
        Me.cmb_DataType.TabIndex = 5
        '
        'cmb_DataOrigin
        '
        Me.cmb_DataOrigin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_DataOrigin.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_DataOrigin.FormattingEnabled = True
        Me.cmb_DataOrigin.Location = New System.Drawing.Point(8, 9)
        Me.cmb_DataOrigin.MaxDropDownItems = 25
        Me.cmb_DataOrigin.Name = "cmb_DataOrigin"
        Me.cmb_DataOrigin.Size = New System.Drawing.Size(165, 25)
        Me.cmb_DataOrigin.TabIndex = 6
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.Gainsboro
        Me.SplitContainer1.Location = New System.Drawing.Point(8, 43)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbox_DataList)
        Me.SplitContainer1.Panel1MinSize = 20
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbox_Graph)
        Me.SplitContainer1.Panel2MinSize = 20
        Me.SplitContainer1.Size = New System.Drawing.Size(809, 439)
        Me.SplitContainer1.SplitterDistance = 205
        Me.SplitContainer1.SplitterWidth = 10
        Me.SplitContainer1.TabIndex = 7
        '
        'gbox_DataList
        '
        Me.gbox_DataList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbox_DataList.BackColor = System.Drawing.Color.Moccasin
        Me.gbox_DataList.Controls.Add(Me.Label1)
        Me.gbox_DataList.Controls.Add(Me.chk_Sorted)
        Me.gbox_DataList.Controls.Add(Me.lbl_NumNations)
        Me.gbox_DataList.Controls.Add(Me.numeric_NumNations)
        Me.gbox_DataList.Controls.Add(Me.ProgressBar1)
        Me.gbox_DataList.Controls.Add(Me.chk_OriginalData)
        Me.gbox_DataList.Controls.Add(Me.txt_DataList)
        Me.gbox_DataList.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbox_DataList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.gbox_DataList.Location = New System.Drawing.Point(0, 0)
        Me.gbox_DataList.Name = "gbox_DataList"
        Me.gbox_DataList.Size = New System.Drawing.Size(809, 204)
        Me.gbox_DataList.TabIndex = 3
        Me.gbox_DataList.TabStop = False
        Me.gbox_DataList.Text = "Lista dati"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(30, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(16)
        Me.Label1.Size = New System.Drawing.Size(106, 52)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Label1"
        '
        'chk_Sorted
        '
        Me.chk_Sorted.AutoSize = True
        Me.chk_Sorted.BackColor = System.Drawing.Color.Moccasin
        Me.chk_Sorted.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_Sorted.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chk_Sorted.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chk_Sorted.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_Sorted.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.chk_Sorted.Location = New System.Drawing.Point(212, 0)
        Me.chk_Sorted.Name = "chk_Sorted"
        Me.chk_Sorted.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.chk_Sorted.Size = New System.Drawing.Size(121, 19)
        Me.chk_Sorted.TabIndex = 168
        Me.chk_Sorted.Text = "Nation list sorted"
        Me.chk_Sorted.UseVisualStyleBackColor = False
        '
        'lbl_NumNations
        '
        Me.lbl_NumNations.AutoSize = True
        Me.lbl_NumNations.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_NumNations.Location = New System.Drawing.Point(502, 8)
        Me.lbl_NumNations.Name = "lbl_NumNations"
        Me.lbl_NumNations.Size = New System.Drawing.Size(62, 18)
        Me.lbl_NumNations.TabIndex = 167
        Me.lbl_NumNations.Text = "Nations"
        '
        'numeric_NumNations
        '
        Me.numeric_NumNations.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numeric_NumNations.Location = New System.Drawing.Point(572, 6)
        Me.numeric_NumNations.Maximum = New Decimal(New Integer() {29, 0, 0, 0})
        Me.numeric_NumNations.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.numeric_NumNations.Name = "numeric_NumNations"
        Me.numeric_NumNations.Size = New System.Drawing.Size(42, 25)
        Me.numeric_NumNations.TabIndex = 166
        Me.numeric_NumNations.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(97, 3)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(108, 23)
        Me.ProgressBar1.TabIndex = 9
        '
        'chk_OriginalData
        '
        Me.chk_OriginalData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk_OriginalData.AutoSize = True
        Me.chk_OriginalData.BackColor = System.Drawing.Color.Moccasin
        Me.chk_OriginalData.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_OriginalData.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chk_OriginalData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chk_OriginalData.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_OriginalData.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.chk_OriginalData.Location = New System.Drawing.Point(698, 0)
        Me.chk_OriginalData.Name = "chk_OriginalData"
        Me.chk_OriginalData.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.chk_OriginalData.Size = New System.Drawing.Size(97, 19)
        Me.chk_OriginalData.TabIndex = 165
        Me.chk_OriginalData.Text = "Dati originali"
        Me.chk_OriginalData.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_OriginalData.UseVisualStyleBackColor = False
        '
        'gbox_Graph
        '
        Me.gbox_Graph.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbox_Graph.BackColor = System.Drawing.Color.Moccasin
        Me.gbox_Graph.Controls.Add(Me.chk_LockScales)
        Me.gbox_Graph.Controls.Add(Me.pbox_Graph)
        Me.gbox_Graph.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbox_Graph.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.gbox_Graph.Location = New System.Drawing.Point(0, 3)
        Me.gbox_Graph.Name = "gbox_Graph"
        Me.gbox_Graph.Size = New System.Drawing.Size(809, 221)
        Me.gbox_Graph.TabIndex = 4
        Me.gbox_Graph.TabStop = False
        Me.gbox_Graph.Text = "Grafico"
        '
        'chk_LockScales
        '
        Me.chk_LockScales.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk_LockScales.AutoSize = True
        Me.chk_LockScales.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chk_LockScales.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_LockScales.Location = New System.Drawing.Point(710, 0)
        Me.chk_LockScales.Name = "chk_LockScales"
        Me.chk_LockScales.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chk_LockScales.Size = New System.Drawing.Size(88, 19)
        Me.chk_LockScales.TabIndex = 4
        Me.chk_LockScales.Text = "Lock scale"
        Me.chk_LockScales.UseVisualStyleBackColor = True
        '
        'pbox_Graph
        '
        Me.pbox_Graph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbox_Graph.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.pbox_Graph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbox_Graph.Location = New System.Drawing.Point(8, 22)
        Me.pbox_Graph.Name = "pbox_Graph"
        Me.pbox_Graph.Size = New System.Drawing.Size(793, 191)
        Me.pbox_Graph.TabIndex = 3
        Me.pbox_Graph.TabStop = False
        '
        'cmb_Province
        '
        Me.cmb_Province.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Province.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Province.FormattingEnabled = True
        Me.cmb_Province.Location = New System.Drawing.Point(404, 9)
        Me.cmb_Province.MaxDropDownItems = 25
        Me.cmb_Province.Name = "cmb_Province"
        Me.cmb_Province.Size = New System.Drawing.Size(218, 25)
        Me.cmb_Province.TabIndex = 8
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuStrip1_HideSelectedNation, Me.ToolStripSeparator1, Me.MenuStrip1_ShowAllNations})
        Me.MenuStrip1.Name = "ContextMenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(183, 54)
        '
        'MenuStrip1_HideSelectedNation
        '
        Me.MenuStrip1_HideSelectedNation.Image = CType(resources.GetObject("MenuStrip1_HideSelectedNation.Image"), System.Drawing.Image)
        Me.MenuStrip1_HideSelectedNation.Name = "MenuStrip1_HideSelectedNation"
        Me.MenuStrip1_HideSelectedNation.Size = New System.Drawing.Size(182, 22)
        Me.MenuStrip1_HideSelectedNation.Text = "Hide selected nation"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(179, 6)
        '
        'MenuStrip1_ShowAllNations
        '
        Me.MenuStrip1_ShowAllNations.Name = "MenuStrip1_ShowAllNations"
        Me.MenuStrip1_ShowAllNations.Size = New System.Drawing.Size(182, 22)
        Me.MenuStrip1_ShowAllNations.Text = "Show all nations"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(824, 488)
        Me.Controls.Add(Me.cmb_Province)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.cmb_DataOrigin)
        Me.Controls.Add(Me.cmb_DataType)
        Me.Controls.Add(Me.cmb_Regions)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(840, 360)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbox_DataList.ResumeLayout(False)
        Me.gbox_DataList.PerformLayout()
        CType(Me.numeric_NumNations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbox_Graph.ResumeLayout(False)
        Me.gbox_Graph.PerformLayout()
        CType(Me.pbox_Graph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txt_DataList As TextBox
    Friend WithEvents cmb_Regions As ComboBox
    Friend WithEvents cmb_DataType As ComboBox
    Friend WithEvents cmb_DataOrigin As ComboBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents gbox_DataList As GroupBox
    Friend WithEvents chk_OriginalData As CheckBox
    Friend WithEvents gbox_Graph As GroupBox
    Friend WithEvents pbox_Graph As PictureBox
    Friend WithEvents cmb_Province As ComboBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents chk_LockScales As CheckBox
    Friend WithEvents numeric_NumNations As NumericUpDown
    Friend WithEvents lbl_NumNations As Label
    Friend WithEvents MenuStrip1 As ContextMenuStrip
    Friend WithEvents MenuStrip1_HideSelectedNation As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents MenuStrip1_ShowAllNations As ToolStripMenuItem
    Friend WithEvents chk_Sorted As CheckBox
    Friend WithEvents Label1 As Label

End Class
