<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainForm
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
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mainForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnClearElement = New System.Windows.Forms.Button()
        Me.dgMessages = New System.Windows.Forms.DataGridView()
        Me.colInFilePath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInFileName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFormat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnClearList = New System.Windows.Forms.Button()
        Me.btnSelectFiles = New System.Windows.Forms.Button()
        Me.rbModes = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.labelProgress = New System.Windows.Forms.Label()
        Me.progBar = New System.Windows.Forms.ProgressBar()
        Me.txtBrowse = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnStartConversion = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.helpLink = New System.Windows.Forms.LinkLabel()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgMessages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(26, 27)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(98, 13)
        Label2.TabIndex = 35
        Label2.Text = "Conversion Format:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(29, 54)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(95, 13)
        Label3.TabIndex = 35
        Label3.Text = "Destination Folder:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnClearElement)
        Me.GroupBox1.Controls.Add(Me.dgMessages)
        Me.GroupBox1.Controls.Add(Me.btnClearList)
        Me.GroupBox1.Controls.Add(Me.btnSelectFiles)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 26)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(12)
        Me.GroupBox1.Size = New System.Drawing.Size(648, 332)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " 1: Select input file(s) "
        '
        'btnClearElement
        '
        Me.btnClearElement.Enabled = False
        Me.btnClearElement.Location = New System.Drawing.Point(405, 33)
        Me.btnClearElement.Name = "btnClearElement"
        Me.btnClearElement.Size = New System.Drawing.Size(108, 23)
        Me.btnClearElement.TabIndex = 34
        Me.btnClearElement.Text = "Clear Element(s)"
        Me.btnClearElement.UseVisualStyleBackColor = True
        '
        'dgMessages
        '
        Me.dgMessages.AllowDrop = True
        Me.dgMessages.AllowUserToAddRows = False
        Me.dgMessages.AllowUserToDeleteRows = False
        Me.dgMessages.AllowUserToResizeRows = False
        Me.dgMessages.BackgroundColor = System.Drawing.Color.DarkGray
        Me.dgMessages.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgMessages.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgMessages.ColumnHeadersHeight = 20
        Me.dgMessages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgMessages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInFilePath, Me.colInFileName, Me.colSize, Me.colFormat, Me.colDest})
        Me.dgMessages.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgMessages.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgMessages.GridColor = System.Drawing.Color.DarkGray
        Me.dgMessages.Location = New System.Drawing.Point(12, 62)
        Me.dgMessages.Name = "dgMessages"
        Me.dgMessages.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.dgMessages.RowHeadersVisible = False
        Me.dgMessages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgMessages.Size = New System.Drawing.Size(624, 258)
        Me.dgMessages.TabIndex = 33
        '
        'colInFilePath
        '
        Me.colInFilePath.HeaderText = "Input file path"
        Me.colInFilePath.Name = "colInFilePath"
        Me.colInFilePath.Visible = False
        '
        'colInFileName
        '
        Me.colInFileName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colInFileName.DefaultCellStyle = DataGridViewCellStyle1
        Me.colInFileName.HeaderText = "Input file name"
        Me.colInFileName.MaxInputLength = 1000
        Me.colInFileName.Name = "colInFileName"
        Me.colInFileName.ReadOnly = True
        Me.colInFileName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colSize
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colSize.DefaultCellStyle = DataGridViewCellStyle2
        Me.colSize.HeaderText = "Size (KB)"
        Me.colSize.MaxInputLength = 32
        Me.colSize.Name = "colSize"
        Me.colSize.ReadOnly = True
        Me.colSize.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSize.Width = 80
        '
        'colFormat
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colFormat.DefaultCellStyle = DataGridViewCellStyle3
        Me.colFormat.HeaderText = "Format"
        Me.colFormat.MaxInputLength = 100
        Me.colFormat.Name = "colFormat"
        Me.colFormat.ReadOnly = True
        Me.colFormat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colFormat.Width = 50
        '
        'colDest
        '
        Me.colDest.HeaderText = "Output file name"
        Me.colDest.Name = "colDest"
        Me.colDest.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'btnClearList
        '
        Me.btnClearList.Enabled = False
        Me.btnClearList.Location = New System.Drawing.Point(519, 33)
        Me.btnClearList.Name = "btnClearList"
        Me.btnClearList.Size = New System.Drawing.Size(114, 23)
        Me.btnClearList.TabIndex = 0
        Me.btnClearList.Text = "Clear List"
        Me.btnClearList.UseVisualStyleBackColor = True
        '
        'btnSelectFiles
        '
        Me.btnSelectFiles.Location = New System.Drawing.Point(15, 33)
        Me.btnSelectFiles.Name = "btnSelectFiles"
        Me.btnSelectFiles.Size = New System.Drawing.Size(160, 23)
        Me.btnSelectFiles.TabIndex = 0
        Me.btnSelectFiles.Text = "Select File(s)"
        Me.btnSelectFiles.UseVisualStyleBackColor = True
        '
        'rbModes
        '
        Me.rbModes.BackColor = System.Drawing.Color.White
        Me.rbModes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rbModes.Enabled = False
        Me.rbModes.FormattingEnabled = True
        Me.rbModes.Items.AddRange(New Object() {"24KHz, 1 Mono Channel, 16 Bits, WAV PCM (Default)", "48KHz, 1 Mono Channel, 16 Bits, WAV PCM"})
        Me.rbModes.Location = New System.Drawing.Point(127, 24)
        Me.rbModes.Name = "rbModes"
        Me.rbModes.Size = New System.Drawing.Size(468, 21)
        Me.rbModes.TabIndex = 1
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.labelProgress)
        Me.GroupBox3.Controls.Add(Label3)
        Me.GroupBox3.Controls.Add(Label2)
        Me.GroupBox3.Controls.Add(Me.progBar)
        Me.GroupBox3.Controls.Add(Me.rbModes)
        Me.GroupBox3.Controls.Add(Me.txtBrowse)
        Me.GroupBox3.Controls.Add(Me.btnBrowse)
        Me.GroupBox3.Controls.Add(Me.btnStartConversion)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 364)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(648, 122)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " 2: Convert "
        '
        'labelProgress
        '
        Me.labelProgress.AutoSize = True
        Me.labelProgress.Location = New System.Drawing.Point(73, 93)
        Me.labelProgress.Name = "labelProgress"
        Me.labelProgress.Size = New System.Drawing.Size(51, 13)
        Me.labelProgress.TabIndex = 35
        Me.labelProgress.Text = "Progress:"
        Me.labelProgress.Visible = False
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(127, 89)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(374, 21)
        Me.progBar.TabIndex = 1
        Me.progBar.Visible = False
        '
        'txtBrowse
        '
        Me.txtBrowse.Location = New System.Drawing.Point(127, 51)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.Size = New System.Drawing.Size(443, 20)
        Me.txtBrowse.TabIndex = 2
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(571, 50)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(24, 22)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnStartConversion
        '
        Me.btnStartConversion.Enabled = False
        Me.btnStartConversion.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnStartConversion.Location = New System.Drawing.Point(503, 88)
        Me.btnStartConversion.Name = "btnStartConversion"
        Me.btnStartConversion.Size = New System.Drawing.Size(92, 23)
        Me.btnStartConversion.TabIndex = 0
        Me.btnStartConversion.Text = "Convert"
        Me.btnStartConversion.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 50
        '
        'helpLink
        '
        Me.helpLink.AutoSize = True
        Me.helpLink.Location = New System.Drawing.Point(631, 9)
        Me.helpLink.Name = "helpLink"
        Me.helpLink.Size = New System.Drawing.Size(29, 13)
        Me.helpLink.TabIndex = 1
        Me.helpLink.TabStop = True
        Me.helpLink.Text = "Help"
        '
        'mainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(672, 512)
        Me.Controls.Add(Me.helpLink)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mainForm"
        Me.Text = "MELDAREL Audio Converter"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgMessages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents btnStartConversion As Button
    Friend WithEvents btnSelectFiles As Button
    Friend WithEvents dgMessages As DataGridView
    Friend WithEvents btnClearList As Button
    Friend WithEvents rbModes As ComboBox
    Friend WithEvents btnBrowse As Button
    Friend WithEvents btnClearElement As Button
    Friend WithEvents txtBrowse As TextBox
    Friend WithEvents progBar As ProgressBar
    Friend WithEvents Timer1 As Timer
    Friend WithEvents colInFilePath As DataGridViewTextBoxColumn
    Friend WithEvents colInFileName As DataGridViewTextBoxColumn
    Friend WithEvents colSize As DataGridViewTextBoxColumn
    Friend WithEvents colFormat As DataGridViewTextBoxColumn
    Friend WithEvents colDest As DataGridViewTextBoxColumn
    Friend WithEvents helpLink As LinkLabel
    Friend WithEvents labelProgress As Label
End Class
