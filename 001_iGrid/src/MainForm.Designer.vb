<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PropertyTree = New DevComponents.AdvTree.AdvTree()
        Me.ColumnHeader1 = New DevComponents.AdvTree.ColumnHeader()
        Me.ColumnHeader2 = New DevComponents.AdvTree.ColumnHeader()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.tbSearch = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.GlassButton1 = New Glass.GlassButton()
        Me.CheckBoxX1 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.mnu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FavoritenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PropertyLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.cbMat = New System.Windows.Forms.ComboBox()
        CType(Me.PropertyTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnu.SuspendLayout()
        Me.SuspendLayout()
        '
        'PropertyTree
        '
        Me.PropertyTree.AllowDrop = True
        Me.PropertyTree.AllowExternalDrop = False
        Me.PropertyTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyTree.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.PropertyTree.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.PropertyTree.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.PropertyTree.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.PropertyTree.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.PropertyTree.BackgroundStyle.Class = "TreeBorderKey"
        Me.PropertyTree.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PropertyTree.CellEdit = True
        Me.PropertyTree.Columns.Add(Me.ColumnHeader1)
        Me.PropertyTree.Columns.Add(Me.ColumnHeader2)
        Me.PropertyTree.ColumnsVisible = False
        Me.PropertyTree.DragDropEnabled = False
        Me.PropertyTree.DragDropNodeCopyEnabled = False
        Me.PropertyTree.ExpandButtonSize = New System.Drawing.Size(0, 0)
        Me.PropertyTree.ForeColor = System.Drawing.Color.Black
        Me.PropertyTree.GridColumnLineResizeEnabled = True
        Me.PropertyTree.GridLinesColor = System.Drawing.Color.LightGray
        Me.PropertyTree.GridRowLines = True
        Me.PropertyTree.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY"
        Me.PropertyTree.Location = New System.Drawing.Point(-4, 54)
        Me.PropertyTree.Name = "PropertyTree"
        Me.PropertyTree.NodeHorizontalSpacing = 0
        Me.PropertyTree.NodeSpacing = 0
        Me.PropertyTree.NodeStyle = Me.ElementStyle1
        Me.PropertyTree.PathSeparator = ";"
        Me.PropertyTree.SelectionBoxStyle = DevComponents.AdvTree.eSelectionStyle.FullRowSelect
        Me.PropertyTree.Size = New System.Drawing.Size(336, 416)
        Me.PropertyTree.Styles.Add(Me.ElementStyle1)
        Me.PropertyTree.TabIndex = 0
        Me.PropertyTree.Text = "iProperties"
        Me.PropertyTree.TileSize = New System.Drawing.Size(184, 15)
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader1.StretchToFill = True
        Me.ColumnHeader1.Width.Absolute = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader2.StretchToFill = True
        Me.ColumnHeader2.Width.Absolute = 150
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.Color.Black
        '
        'tbSearch
        '
        Me.tbSearch.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.tbSearch.Border.Class = "TextBoxBorder"
        Me.tbSearch.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.tbSearch.DisabledBackColor = System.Drawing.Color.White
        Me.tbSearch.ForeColor = System.Drawing.Color.Black
        Me.tbSearch.Location = New System.Drawing.Point(12, 24)
        Me.tbSearch.Name = "tbSearch"
        Me.tbSearch.PreventEnterBeep = True
        Me.tbSearch.Size = New System.Drawing.Size(100, 22)
        Me.tbSearch.TabIndex = 2
        Me.tbSearch.WatermarkText = "suchen..."
        '
        'GlassButton1
        '
        Me.GlassButton1.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GlassButton1.ForeColor = System.Drawing.Color.Black
        Me.GlassButton1.Location = New System.Drawing.Point(12, 42)
        Me.GlassButton1.Name = "GlassButton1"
        Me.GlassButton1.Size = New System.Drawing.Size(15, 18)
        Me.GlassButton1.TabIndex = 3
        Me.GlassButton1.Text = "Property hinzufügen"
        Me.GlassButton1.Visible = False
        '
        'CheckBoxX1
        '
        Me.CheckBoxX1.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.CheckBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX1.ForeColor = System.Drawing.Color.Black
        Me.CheckBoxX1.Location = New System.Drawing.Point(118, 27)
        Me.CheckBoxX1.Name = "CheckBoxX1"
        Me.CheckBoxX1.Size = New System.Drawing.Size(139, 23)
        Me.CheckBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.CheckBoxX1.TabIndex = 4
        Me.CheckBoxX1.Text = "nur Favoriten anzeigen"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.White
        Me.LinkLabel1.ForeColor = System.Drawing.Color.Black
        Me.LinkLabel1.Location = New System.Drawing.Point(131, 3)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(114, 13)
        Me.LinkLabel1.TabIndex = 5
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Favoriten bearbeiten"
        '
        'mnu
        '
        Me.mnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FavoritenToolStripMenuItem, Me.PropertyLöschenToolStripMenuItem})
        Me.mnu.Name = "mnu"
        Me.mnu.Size = New System.Drawing.Size(164, 48)
        '
        'FavoritenToolStripMenuItem
        '
        Me.FavoritenToolStripMenuItem.Name = "FavoritenToolStripMenuItem"
        Me.FavoritenToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.FavoritenToolStripMenuItem.Text = "Favoriten"
        '
        'PropertyLöschenToolStripMenuItem
        '
        Me.PropertyLöschenToolStripMenuItem.Name = "PropertyLöschenToolStripMenuItem"
        Me.PropertyLöschenToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.PropertyLöschenToolStripMenuItem.Text = "Property löschen"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.BackColor = System.Drawing.Color.White
        Me.LinkLabel2.ForeColor = System.Drawing.Color.Black
        Me.LinkLabel2.Location = New System.Drawing.Point(12, 3)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(73, 13)
        Me.LinkLabel2.TabIndex = 6
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "aktualisieren"
        '
        'cbMat
        '
        Me.cbMat.BackColor = System.Drawing.Color.White
        Me.cbMat.ForeColor = System.Drawing.Color.Black
        Me.cbMat.FormattingEnabled = True
        Me.cbMat.Location = New System.Drawing.Point(-37, 477)
        Me.cbMat.Name = "cbMat"
        Me.cbMat.Size = New System.Drawing.Size(121, 21)
        Me.cbMat.TabIndex = 7
        Me.cbMat.Visible = False
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(333, 500)
        Me.Controls.Add(Me.cbMat)
        Me.Controls.Add(Me.LinkLabel2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.CheckBoxX1)
        Me.Controls.Add(Me.GlassButton1)
        Me.Controls.Add(Me.tbSearch)
        Me.Controls.Add(Me.PropertyTree)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "iGrid"
        CType(Me.PropertyTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PropertyTree As DevComponents.AdvTree.AdvTree
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ColumnHeader1 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents ColumnHeader2 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents tbSearch As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents GlassButton1 As Glass.GlassButton
    Friend WithEvents CheckBoxX1 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents mnu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FavoritenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents cbMat As System.Windows.Forms.ComboBox
    Friend WithEvents PropertyLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents propdelmnuItem As System.Windows.Forms.ToolStripMenuItem
End Class
