<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class KSPFormImageBox
    Inherits System.Windows.Forms.PictureBox

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cms1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsLoad = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsOrientation = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsRot90 = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsRot180 = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsRot270 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsFlipx = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsFlipy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmbSize = New System.Windows.Forms.ToolStripComboBox
        Me.cms1.SuspendLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cms1
        '
        Me.cms1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsCopy, Me.cmsPaste, Me.ToolStripSeparator1, Me.cmsSaveAs, Me.cmsLoad, Me.ToolStripSeparator2, Me.cmsOrientation, Me.ToolStripSeparator4, Me.cmbSize})
        Me.cms1.Name = "cms1"
        Me.cms1.Size = New System.Drawing.Size(182, 157)
        '
        'cmsCopy
        '
        Me.cmsCopy.Image = My.Resources.Resources.page_copy
        Me.cmsCopy.Name = "cmsCopy"
        Me.cmsCopy.Size = New System.Drawing.Size(181, 22)
        Me.cmsCopy.Text = "Copy"
        '
        'cmsPaste
        '
        Me.cmsPaste.Image = My.Resources.Resources.page_paste
        Me.cmsPaste.Name = "cmsPaste"
        Me.cmsPaste.Size = New System.Drawing.Size(181, 22)
        Me.cmsPaste.Text = "Paste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(178, 6)
        '
        'cmsSaveAs
        '
        Me.cmsSaveAs.Image = My.Resources.Resources.page_save
        Me.cmsSaveAs.Name = "cmsSaveAs"
        Me.cmsSaveAs.Size = New System.Drawing.Size(181, 22)
        Me.cmsSaveAs.Text = "Save Image As"
        '
        'cmsLoad
        '
        Me.cmsLoad.Image = My.Resources.Resources.folder_image
        Me.cmsLoad.Name = "cmsLoad"
        Me.cmsLoad.Size = New System.Drawing.Size(181, 22)
        Me.cmsLoad.Text = "Load Image"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(178, 6)
        '
        'cmsOrientation
        '
        Me.cmsOrientation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsRot90, Me.cmsRot180, Me.cmsRot270, Me.ToolStripSeparator3, Me.cmsFlipx, Me.cmsFlipy})
        Me.cmsOrientation.Image = My.Resources.Resources.arrow_out
        Me.cmsOrientation.Name = "cmsOrientation"
        Me.cmsOrientation.Size = New System.Drawing.Size(181, 22)
        Me.cmsOrientation.Text = "Orientation"
        '
        'cmsRot90
        '
        Me.cmsRot90.Image = My.Resources.Resources.shape_rotate_clockwise
        Me.cmsRot90.Name = "cmsRot90"
        Me.cmsRot90.Size = New System.Drawing.Size(160, 22)
        Me.cmsRot90.Text = "Rotate 90"
        '
        'cmsRot180
        '
        Me.cmsRot180.Image = My.Resources.Resources.arrow_undo
        Me.cmsRot180.Name = "cmsRot180"
        Me.cmsRot180.Size = New System.Drawing.Size(160, 22)
        Me.cmsRot180.Text = "Rotate 180"
        Me.cmsRot180.Visible = False
        '
        'cmsRot270
        '
        Me.cmsRot270.Image = My.Resources.Resources.arrow_rotate_clockwise
        Me.cmsRot270.Name = "cmsRot270"
        Me.cmsRot270.Size = New System.Drawing.Size(160, 22)
        Me.cmsRot270.Text = "Rotate 270"
        Me.cmsRot270.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(157, 6)
        '
        'cmsFlipx
        '
        Me.cmsFlipx.Image = My.Resources.Resources.shape_flip_horizontal
        Me.cmsFlipx.Name = "cmsFlipx"
        Me.cmsFlipx.Size = New System.Drawing.Size(160, 22)
        Me.cmsFlipx.Text = "Flip Horizontally"
        '
        'cmsFlipy
        '
        Me.cmsFlipy.Image = My.Resources.Resources.shape_flip_vertical
        Me.cmsFlipy.Name = "cmsFlipy"
        Me.cmsFlipy.Size = New System.Drawing.Size(160, 22)
        Me.cmsFlipy.Text = "Flip Vertically"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(178, 6)
        '
        'cmbSize
        '
        Me.cmbSize.Items.AddRange(New Object() {"None", "Stretch Image", "Center Image", "Zoom Image", "AutoSize"})
        Me.cmbSize.Name = "cmbSize"
        Me.cmbSize.Size = New System.Drawing.Size(121, 21)
        Me.cmbSize.Text = "Size Mode"
        '
        'KSPFormImageBox
        '
        Me.cms1.ResumeLayout(False)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cms1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsLoad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsOrientation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsRot90 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsRot180 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsRot270 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsFlipx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsFlipy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmbSize As System.Windows.Forms.ToolStripComboBox
End Class
