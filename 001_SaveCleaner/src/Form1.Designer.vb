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
        Me.components = New System.ComponentModel.Container()
        Me.lstSave = New System.Windows.Forms.ListView()
        Me.imgSave = New System.Windows.Forms.ImageList(Me.components)
        Me.btnClean = New System.Windows.Forms.Button()
        Me.btnClearMemory = New System.Windows.Forms.Button()
        Me.btnBackup = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.bgwClean = New System.ComponentModel.BackgroundWorker()
        Me.bgwCleanMemory = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'lstSave
        '
        Me.lstSave.LargeImageList = Me.imgSave
        Me.lstSave.Location = New System.Drawing.Point(13, 13)
        Me.lstSave.MultiSelect = False
        Me.lstSave.Name = "lstSave"
        Me.lstSave.Size = New System.Drawing.Size(550, 240)
        Me.lstSave.TabIndex = 0
        Me.lstSave.UseCompatibleStateImageBehavior = False
        '
        'imgSave
        '
        Me.imgSave.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgSave.ImageSize = New System.Drawing.Size(200, 200)
        Me.imgSave.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnClean
        '
        Me.btnClean.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClean.Location = New System.Drawing.Point(571, 13)
        Me.btnClean.Name = "btnClean"
        Me.btnClean.Size = New System.Drawing.Size(107, 23)
        Me.btnClean.TabIndex = 1
        Me.btnClean.Text = "Clean"
        Me.btnClean.UseVisualStyleBackColor = True
        '
        'btnClearMemory
        '
        Me.btnClearMemory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearMemory.Location = New System.Drawing.Point(571, 43)
        Me.btnClearMemory.Name = "btnClearMemory"
        Me.btnClearMemory.Size = New System.Drawing.Size(107, 23)
        Me.btnClearMemory.TabIndex = 2
        Me.btnClearMemory.Text = "Clear Memory"
        Me.btnClearMemory.UseVisualStyleBackColor = True
        '
        'btnBackup
        '
        Me.btnBackup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBackup.Location = New System.Drawing.Point(571, 73)
        Me.btnBackup.Name = "btnBackup"
        Me.btnBackup.Size = New System.Drawing.Size(107, 23)
        Me.btnBackup.TabIndex = 3
        Me.btnBackup.Text = "Backup Save"
        Me.btnBackup.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(571, 227)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(107, 23)
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(693, 262)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnBackup)
        Me.Controls.Add(Me.btnClearMemory)
        Me.Controls.Add(Me.btnClean)
        Me.Controls.Add(Me.lstSave)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Save Cleaner V2 By Pelvetra"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstSave As System.Windows.Forms.ListView
    Friend WithEvents btnClean As System.Windows.Forms.Button
    Friend WithEvents imgSave As System.Windows.Forms.ImageList
    Friend WithEvents btnClearMemory As System.Windows.Forms.Button
    Friend WithEvents btnBackup As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents bgwClean As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwCleanMemory As System.ComponentModel.BackgroundWorker

End Class
