<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.txtInputFile = New System.Windows.Forms.TextBox()
        Me.btnAutoRecover = New System.Windows.Forms.Button()
        Me.txtTruncationAmount = New System.Windows.Forms.NumericUpDown()
        Me.lblTruncationAmount = New System.Windows.Forms.Label()
        Me.menuMain = New System.Windows.Forms.MenuStrip()
        Me.popupFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuitemAuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuitemMethod1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuitemMethod2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuitemMethod3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuitemMethod4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.miHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.miTryWordFix = New System.Windows.Forms.ToolStripMenuItem()
        Me.picWordFixLink = New System.Windows.Forms.PictureBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnRecoverMethods = New System.Windows.Forms.Button()
        Me.popupRecover = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.popupmenuitemAuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.popupmenuitemMethod1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupmenuitemMethod2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupmenuitemMethod3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupmenuitemMethod4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.progressAuto = New System.Windows.Forms.ProgressBar()
        CType(Me.txtTruncationAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.menuMain.SuspendLayout()
        CType(Me.picWordFixLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.popupRecover.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlgOpenFile
        '
        Me.dlgOpenFile.FileName = "dlgOpenFile"
        '
        'txtInputFile
        '
        Me.txtInputFile.AllowDrop = True
        Me.txtInputFile.Location = New System.Drawing.Point(11, 35)
        Me.txtInputFile.Margin = New System.Windows.Forms.Padding(2)
        Me.txtInputFile.Name = "txtInputFile"
        Me.txtInputFile.Size = New System.Drawing.Size(304, 20)
        Me.txtInputFile.TabIndex = 0
        '
        'btnAutoRecover
        '
        Me.btnAutoRecover.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnAutoRecover.Location = New System.Drawing.Point(382, 35)
        Me.btnAutoRecover.Margin = New System.Windows.Forms.Padding(2)
        Me.btnAutoRecover.Name = "btnAutoRecover"
        Me.btnAutoRecover.Size = New System.Drawing.Size(69, 65)
        Me.btnAutoRecover.TabIndex = 4
        Me.btnAutoRecover.Text = "Recover"
        Me.btnAutoRecover.UseVisualStyleBackColor = True
        '
        'txtTruncationAmount
        '
        Me.txtTruncationAmount.Location = New System.Drawing.Point(11, 80)
        Me.txtTruncationAmount.Margin = New System.Windows.Forms.Padding(2)
        Me.txtTruncationAmount.Name = "txtTruncationAmount"
        Me.txtTruncationAmount.Size = New System.Drawing.Size(64, 20)
        Me.txtTruncationAmount.TabIndex = 2
        Me.txtTruncationAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtTruncationAmount.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'lblTruncationAmount
        '
        Me.lblTruncationAmount.AutoSize = True
        Me.lblTruncationAmount.Location = New System.Drawing.Point(91, 74)
        Me.lblTruncationAmount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTruncationAmount.Name = "lblTruncationAmount"
        Me.lblTruncationAmount.Size = New System.Drawing.Size(277, 26)
        Me.lblTruncationAmount.TabIndex = 3
        Me.lblTruncationAmount.Text = "Document.xml File Truncation Amount -  If unsuccessful " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "restart Savvy DOCX Recovery " & _
            "and increase or decrease."
        Me.lblTruncationAmount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'menuMain
        '
        Me.menuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popupFile, Me.ToolsToolStripMenuItem, Me.popupHelp})
        Me.menuMain.Location = New System.Drawing.Point(0, 0)
        Me.menuMain.Name = "menuMain"
        Me.menuMain.Padding = New System.Windows.Forms.Padding(4, 1, 0, 1)
        Me.menuMain.Size = New System.Drawing.Size(579, 24)
        Me.menuMain.TabIndex = 0
        Me.menuMain.Text = "menuMain"
        '
        'popupFile
        '
        Me.popupFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miExit})
        Me.popupFile.Name = "popupFile"
        Me.popupFile.Size = New System.Drawing.Size(35, 22)
        Me.popupFile.Text = "File"
        '
        'miExit
        '
        Me.miExit.Name = "miExit"
        Me.miExit.Size = New System.Drawing.Size(94, 22)
        Me.miExit.Text = "Exit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuitemAuto, Me.ToolStripSeparator1, Me.menuitemMethod1, Me.menuitemMethod2, Me.menuitemMethod3, Me.menuitemMethod4})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(60, 22)
        Me.ToolsToolStripMenuItem.Text = "Recover"
        '
        'menuitemAuto
        '
        Me.menuitemAuto.Name = "menuitemAuto"
        Me.menuitemAuto.Size = New System.Drawing.Size(204, 22)
        Me.menuitemAuto.Text = "Auto"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(201, 6)
        '
        'menuitemMethod1
        '
        Me.menuitemMethod1.Name = "menuitemMethod1"
        Me.menuitemMethod1.Size = New System.Drawing.Size(204, 22)
        Me.menuitemMethod1.Text = "Method 1 - Repair"
        Me.menuitemMethod1.ToolTipText = "Attempts to repair the whole package including text, styles, images etc"
        '
        'menuitemMethod2
        '
        Me.menuitemMethod2.Name = "menuitemMethod2"
        Me.menuitemMethod2.Size = New System.Drawing.Size(204, 22)
        Me.menuitemMethod2.Text = "Method 2 - Transplantation"
        Me.menuitemMethod2.ToolTipText = "Attempts to extract and repair only Document.xml and then insert it to a blank pa" & _
            "ckage"
        '
        'menuitemMethod3
        '
        Me.menuitemMethod3.Name = "menuitemMethod3"
        Me.menuitemMethod3.Size = New System.Drawing.Size(204, 22)
        Me.menuitemMethod3.Text = "Method 3 - Salvage"
        Me.menuitemMethod3.ToolTipText = "Alternative repair approach combined with Document.xml transplantation"
        '
        'menuitemMethod4
        '
        Me.menuitemMethod4.Name = "menuitemMethod4"
        Me.menuitemMethod4.Size = New System.Drawing.Size(204, 22)
        Me.menuitemMethod4.Text = "Method 4"
        '
        'popupHelp
        '
        Me.popupHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miHelp, Me.miAbout, Me.ToolStripSeparator2, Me.miTryWordFix})
        Me.popupHelp.Name = "popupHelp"
        Me.popupHelp.Size = New System.Drawing.Size(41, 22)
        Me.popupHelp.Text = "Help"
        '
        'miHelp
        '
        Me.miHelp.Name = "miHelp"
        Me.miHelp.Size = New System.Drawing.Size(134, 22)
        Me.miHelp.Text = "Help"
        '
        'miAbout
        '
        Me.miAbout.Name = "miAbout"
        Me.miAbout.Size = New System.Drawing.Size(134, 22)
        Me.miAbout.Text = "About"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(131, 6)
        '
        'miTryWordFix
        '
        Me.miTryWordFix.Name = "miTryWordFix"
        Me.miTryWordFix.Size = New System.Drawing.Size(134, 22)
        Me.miTryWordFix.Text = "Try WordFix"
        '
        'picWordFixLink
        '
        Me.picWordFixLink.BackColor = System.Drawing.Color.Transparent
        Me.picWordFixLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picWordFixLink.Image = My.Resources.Resources.WordFix
        Me.picWordFixLink.Location = New System.Drawing.Point(493, 34)
        Me.picWordFixLink.Name = "picWordFixLink"
        Me.picWordFixLink.Size = New System.Drawing.Size(67, 65)
        Me.picWordFixLink.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWordFixLink.TabIndex = 54
        Me.picWordFixLink.TabStop = False
        Me.picWordFixLink.Tag = "Open and Extract Data"
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(319, 35)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(2)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(44, 21)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnRecoverMethods
        '
        Me.btnRecoverMethods.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnRecoverMethods.Location = New System.Drawing.Point(450, 35)
        Me.btnRecoverMethods.Margin = New System.Windows.Forms.Padding(2)
        Me.btnRecoverMethods.Name = "btnRecoverMethods"
        Me.btnRecoverMethods.Size = New System.Drawing.Size(19, 65)
        Me.btnRecoverMethods.TabIndex = 4
        Me.btnRecoverMethods.Text = ">"
        Me.btnRecoverMethods.UseVisualStyleBackColor = True
        '
        'popupRecover
        '
        Me.popupRecover.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popupmenuitemAuto, Me.ToolStripSeparator3, Me.popupmenuitemMethod1, Me.popupmenuitemMethod2, Me.popupmenuitemMethod3, Me.popupmenuitemMethod4})
        Me.popupRecover.Name = "popupRecover"
        Me.popupRecover.Size = New System.Drawing.Size(205, 120)
        '
        'popupmenuitemAuto
        '
        Me.popupmenuitemAuto.Name = "popupmenuitemAuto"
        Me.popupmenuitemAuto.Size = New System.Drawing.Size(204, 22)
        Me.popupmenuitemAuto.Text = "Auto"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(201, 6)
        '
        'popupmenuitemMethod1
        '
        Me.popupmenuitemMethod1.Name = "popupmenuitemMethod1"
        Me.popupmenuitemMethod1.Size = New System.Drawing.Size(204, 22)
        Me.popupmenuitemMethod1.Text = "Method 1 - Repair"
        Me.popupmenuitemMethod1.ToolTipText = "Attempts to repair the whole package including text, styles, images etc"
        '
        'popupmenuitemMethod2
        '
        Me.popupmenuitemMethod2.Name = "popupmenuitemMethod2"
        Me.popupmenuitemMethod2.Size = New System.Drawing.Size(204, 22)
        Me.popupmenuitemMethod2.Text = "Method 2 - Transplantation"
        Me.popupmenuitemMethod2.ToolTipText = "Attempts to extract and repair only Document.xml and then insert it to a blank pa" & _
            "ckage"
        '
        'popupmenuitemMethod3
        '
        Me.popupmenuitemMethod3.Name = "popupmenuitemMethod3"
        Me.popupmenuitemMethod3.Size = New System.Drawing.Size(204, 22)
        Me.popupmenuitemMethod3.Text = "Method 3 - Salvage"
        Me.popupmenuitemMethod3.ToolTipText = "Alternative repair approach combined with Document.xml transplantation"
        '
        'popupmenuitemMethod4
        '
        Me.popupmenuitemMethod4.Name = "popupmenuitemMethod4"
        Me.popupmenuitemMethod4.Size = New System.Drawing.Size(204, 22)
        Me.popupmenuitemMethod4.Text = "Method 4"
        '
        'progressAuto
        '
        Me.progressAuto.Location = New System.Drawing.Point(11, 35)
        Me.progressAuto.Maximum = 4
        Me.progressAuto.Name = "progressAuto"
        Me.progressAuto.Size = New System.Drawing.Size(352, 21)
        Me.progressAuto.Step = 1
        Me.progressAuto.TabIndex = 56
        Me.progressAuto.Visible = False
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(579, 111)
        Me.Controls.Add(Me.picWordFixLink)
        Me.Controls.Add(Me.progressAuto)
        Me.Controls.Add(Me.lblTruncationAmount)
        Me.Controls.Add(Me.txtTruncationAmount)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.btnRecoverMethods)
        Me.Controls.Add(Me.btnAutoRecover)
        Me.Controls.Add(Me.txtInputFile)
        Me.Controls.Add(Me.menuMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.menuMain
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = _strAppName
        CType(Me.txtTruncationAmount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.menuMain.ResumeLayout(False)
        Me.menuMain.PerformLayout()
        CType(Me.picWordFixLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.popupRecover.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTruncationAmount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTruncationAmount As System.Windows.Forms.Label
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtInputFile As System.Windows.Forms.TextBox
    Friend WithEvents btnAutoRecover As System.Windows.Forms.Button
    Friend WithEvents menuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents popupHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picWordFixLink As System.Windows.Forms.PictureBox
    Friend WithEvents miExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTryWordFix As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuitemAuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuitemMethod1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuitemMethod2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuitemMethod3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRecoverMethods As System.Windows.Forms.Button
    Friend WithEvents popupRecover As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents popupmenuitemAuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupmenuitemMethod1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupmenuitemMethod2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupmenuitemMethod3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents progressAuto As System.Windows.Forms.ProgressBar
    Friend WithEvents menuitemMethod4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupmenuitemMethod4 As System.Windows.Forms.ToolStripMenuItem

End Class
