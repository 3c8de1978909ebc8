<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KSPFormImageBoxTools
    Inherits System.Windows.Forms.ToolStrip

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tCopy = New System.Windows.Forms.ToolStripButton
        Me.tPaste = New System.Windows.Forms.ToolStripButton
        Me.tSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.tLoad = New System.Windows.Forms.ToolStripButton
        Me.tSave = New System.Windows.Forms.ToolStripButton
        Me.tSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.tRot90 = New System.Windows.Forms.ToolStripButton
        Me.tFlipX = New System.Windows.Forms.ToolStripButton
        Me.tFlipY = New System.Windows.Forms.ToolStripButton
        Me.SuspendLayout()
        '
        'tCopy
        '
        Me.tCopy.Name = "tCopy"
        Me.tCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tCopy.Image = My.Resources.Resources.page_copy
        Me.tCopy.Size = New System.Drawing.Size(18, 18)
        Me.tCopy.Text = "Copy Image"
        '
        'tPaste
        '
        Me.tPaste.Name = "tPaste"
        Me.tPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tPaste.Image = My.Resources.Resources.page_paste
        Me.tPaste.Size = New System.Drawing.Size(18, 18)
        Me.tPaste.Text = "Paste Image"
        '
        'tSep1
        '
        Me.tSep1.Name = "tSep1"
        Me.tSep1.Size = New System.Drawing.Size(6, 6)
        '
        'tLoad
        '
        Me.tLoad.Name = "tLoad"
        Me.tLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tLoad.Image = My.Resources.Resources.folder_image
        Me.tLoad.Size = New System.Drawing.Size(18, 18)
        Me.tLoad.Text = "Load Image"
        '
        'tSave
        '
        Me.tSave.Name = "tSave"
        Me.tSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tSave.Image = My.Resources.Resources.page_save
        Me.tSave.Size = New System.Drawing.Size(18, 18)
        Me.tSave.Text = "Save Image As"
        '
        'tSep2
        '
        Me.tSep2.Name = "tSep2"
        Me.tSep2.Size = New System.Drawing.Size(6, 6)
        '
        'tRot90
        '
        Me.tRot90.Name = "tRot90"
        Me.tRot90.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tRot90.Image = My.Resources.Resources.shape_rotate_clockwise
        Me.tRot90.Size = New System.Drawing.Size(18, 18)
        Me.tRot90.Text = "Rotate Clockwise"
        '
        'tFlipX
        '
        Me.tFlipX.Name = "tFlipX"
        Me.tFlipX.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tFlipX.Image = My.Resources.Resources.shape_flip_horizontal
        Me.tFlipX.Size = New System.Drawing.Size(18, 18)
        Me.tFlipX.Text = "Flip Horizontaly"
        '
        'tFlipY
        '
        Me.tFlipY.Name = "tFlipY"
        Me.tFlipY.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tFlipY.Image = My.Resources.Resources.shape_flip_vertical
        Me.tFlipY.Size = New System.Drawing.Size(18, 18)
        Me.tFlipY.Text = "Flip Vertically"
        '
        'KSPFormImageBoxTools
        '
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tCopy, Me.tPaste, Me.tSep1, Me.tSave, Me.tLoad, Me.tSep2, Me.tRot90, Me.tFlipX, Me.tFlipY})
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents tSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents tSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tRot90 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tFlipX As System.Windows.Forms.ToolStripButton
    Friend WithEvents tFlipY As System.Windows.Forms.ToolStripButton
End Class
