<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProductDownloads
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents pnlDownload As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents pnlError As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents tmrUnload As System.Windows.Forms.Timer
    Friend WithEvents lblError As System.Windows.Forms.TextBox
    Friend WithEvents tmrRetry As System.Windows.Forms.Timer
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents Status1 As System.Windows.Forms.Label
    Friend WithEvents tmrLoad As System.Windows.Forms.Timer
    Friend WithEvents LoadingCircle2 As CYRINO.ProductSelection.LoadingCircle
    Friend WithEvents bRetry As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ChkVisible As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProductDownloads))
        Me.bOK = New System.Windows.Forms.Button()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.pnlDownload = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.pnlError = New System.Windows.Forms.Panel()
        Me.lblError = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.tmrUnload = New System.Windows.Forms.Timer(Me.components)
        Me.tmrRetry = New System.Windows.Forms.Timer(Me.components)
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.Status1 = New System.Windows.Forms.Label()
        Me.tmrLoad = New System.Windows.Forms.Timer(Me.components)
        Me.LoadingCircle2 = New CYRINO.ProductSelection.LoadingCircle()
        Me.bRetry = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.pnlDownload.SuspendLayout()
        Me.pnlError.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'bOK
        '
        Me.bOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOK.AutoSize = True
        Me.bOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bOK.Location = New System.Drawing.Point(350, 332)
        Me.bOK.Name = "bOK"
        Me.bOK.Size = New System.Drawing.Size(90, 24)
        Me.bOK.TabIndex = 0
        Me.bOK.Text = "&Download"
        '
        'bCancel
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.AutoSize = True
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCancel.Location = New System.Drawing.Point(454, 332)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(90, 24)
        Me.bCancel.TabIndex = 1
        Me.bCancel.Text = "&Close"
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.Location = New System.Drawing.Point(12, 11)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(339, 44)
        Me.lblCaption.TabIndex = 75
        Me.lblCaption.Text = "Select product data to download."
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Location = New System.Drawing.Point(12, 62)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(531, 261)
        Me.ListView1.TabIndex = 80
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'pnlDownload
        '
        Me.pnlDownload.Controls.Add(Me.lblStatus)
        Me.pnlDownload.Controls.Add(Me.ProgressBar1)
        Me.pnlDownload.Location = New System.Drawing.Point(259, 116)
        Me.pnlDownload.Name = "pnlDownload"
        Me.pnlDownload.Size = New System.Drawing.Size(108, 168)
        Me.pnlDownload.TabIndex = 84
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblStatus.Location = New System.Drawing.Point(4, 11)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(101, 101)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "..."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 115)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(102, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'pnlError
        '
        Me.pnlError.BackColor = System.Drawing.Color.White
        Me.pnlError.Controls.Add(Me.lblError)
        Me.pnlError.Controls.Add(Me.PictureBox2)
        Me.pnlError.Location = New System.Drawing.Point(-3, 116)
        Me.pnlError.Name = "pnlError"
        Me.pnlError.Size = New System.Drawing.Size(113, 100)
        Me.pnlError.TabIndex = 85
        '
        'lblError
        '
        Me.lblError.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblError.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblError.Location = New System.Drawing.Point(41, 24)
        Me.lblError.Multiline = True
        Me.lblError.Name = "lblError"
        Me.lblError.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lblError.Size = New System.Drawing.Size(69, 73)
        Me.lblError.TabIndex = 3
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(3, 24)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'tmrUnload
        '
        Me.tmrUnload.Interval = 15000
        '
        'tmrRetry
        '
        Me.tmrRetry.Interval = 5000
        '
        'chkSelectAll
        '
        Me.chkSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.Location = New System.Drawing.Point(19, 332)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(79, 17)
        Me.chkSelectAll.TabIndex = 86
        Me.chkSelectAll.Text = "&Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = True
        '
        'Status1
        '
        Me.Status1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Status1.AutoEllipsis = True
        Me.Status1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.Status1.Location = New System.Drawing.Point(144, 179)
        Me.Status1.Name = "Status1"
        Me.Status1.Size = New System.Drawing.Size(353, 19)
        Me.Status1.TabIndex = 87
        Me.Status1.Text = "..."
        Me.Status1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmrLoad
        '
        '
        'LoadingCircle2
        '
        Me.LoadingCircle2.Active = False
        Me.LoadingCircle2.Color = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.LoadingCircle2.InnerCircleRadius = 5
        Me.LoadingCircle2.Location = New System.Drawing.Point(105, 177)
        Me.LoadingCircle2.Name = "LoadingCircle2"
        Me.LoadingCircle2.NumberSpoke = 12
        Me.LoadingCircle2.OuterCircleRadius = 11
        Me.LoadingCircle2.RotationSpeed = 100
        Me.LoadingCircle2.Size = New System.Drawing.Size(31, 26)
        Me.LoadingCircle2.SpokeThickness = 2
        Me.LoadingCircle2.StylePreset = CYRINO.ProductSelection.LoadingCircle.StylePresets.MacOSX
        Me.LoadingCircle2.TabIndex = 89
        Me.LoadingCircle2.Text = "LoadingCircle2"
        '
        'bRetry
        '
        Me.bRetry.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bRetry.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bRetry.Location = New System.Drawing.Point(238, 329)
        Me.bRetry.Name = "bRetry"
        Me.bRetry.Size = New System.Drawing.Size(90, 24)
        Me.bRetry.TabIndex = 90
        Me.bRetry.Text = "Re-Try"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(350, 12)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(193, 21)
        Me.ComboBox1.TabIndex = 92
        '
        'frmProductDownloads
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(555, 365)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.bRetry)
        Me.Controls.Add(Me.LoadingCircle2)
        Me.Controls.Add(Me.Status1)
        Me.Controls.Add(Me.chkSelectAll)
        Me.Controls.Add(Me.pnlError)
        Me.Controls.Add(Me.pnlDownload)
        Me.Controls.Add(Me.bOK)
        Me.Controls.Add(Me.bCancel)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.lblCaption)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProductDownloads"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Product Downloads"
        Me.pnlDownload.ResumeLayout(False)
        Me.pnlError.ResumeLayout(False)
        Me.pnlError.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
