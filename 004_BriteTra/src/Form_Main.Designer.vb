Namespace BriteTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main
    Inherits System.Windows.Forms.Form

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
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PictureBox_Main = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip_Main = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Main_TSMI_CurrentPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Main_TSMI_RotateNormal = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_TSMI_RotateRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_TSMI_Rotate180 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_TSMI_RotateLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Main_TSMI_SwitchBGColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_Separator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Main_TSMI_ClearCache = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_Separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.Main_TSCB_ScreenSelect = New System.Windows.Forms.ToolStripComboBox()
        Me.Main_TSMI_NextScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.Main_TSMI_PreviousScreen = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PictureBox_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox_Main
        '
        Me.PictureBox_Main.ContextMenuStrip = Me.ContextMenuStrip_Main
        Me.PictureBox_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox_Main.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox_Main.Name = "PictureBox_Main"
        Me.PictureBox_Main.Size = New System.Drawing.Size(343, 175)
        Me.PictureBox_Main.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Main.TabIndex = 0
        Me.PictureBox_Main.TabStop = False
        '
        'ContextMenuStrip_Main
        '
        Me.ContextMenuStrip_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Main_TSMI_CurrentPicture, Me.Main_Separator1, Me.Main_TSMI_RotateNormal, Me.Main_TSMI_RotateRight, Me.Main_TSMI_Rotate180, Me.Main_TSMI_RotateLeft, Me.Main_Separator2, Me.Main_TSMI_SwitchBGColor, Me.Main_Separator3, Me.Main_TSMI_ClearCache, Me.Main_Separator4, Me.Main_TSMI_NextScreen, Me.Main_TSMI_PreviousScreen, Me.Main_TSCB_ScreenSelect})
        Me.ContextMenuStrip_Main.Name = "ContextMenuStrip_Main"
        Me.ContextMenuStrip_Main.Size = New System.Drawing.Size(205, 253)
        '
        'Main_TSMI_CurrentPicture
        '
        Me.Main_TSMI_CurrentPicture.Enabled = False
        Me.Main_TSMI_CurrentPicture.Name = "Main_TSMI_CurrentPicture"
        Me.Main_TSMI_CurrentPicture.Size = New System.Drawing.Size(204, 22)
        '
        'Main_Separator1
        '
        Me.Main_Separator1.Name = "Main_Separator1"
        Me.Main_Separator1.Size = New System.Drawing.Size(201, 6)
        '
        'Main_TSMI_RotateNormal
        '
        Me.Main_TSMI_RotateNormal.Name = "Main_TSMI_RotateNormal"
        Me.Main_TSMI_RotateNormal.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_RotateNormal.Text = "Aufrecht"
        '
        'Main_TSMI_RotateRight
        '
        Me.Main_TSMI_RotateRight.Name = "Main_TSMI_RotateRight"
        Me.Main_TSMI_RotateRight.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_RotateRight.Text = "Rechts rotieren"
        '
        'Main_TSMI_Rotate180
        '
        Me.Main_TSMI_Rotate180.Name = "Main_TSMI_Rotate180"
        Me.Main_TSMI_Rotate180.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_Rotate180.Text = "180° rotieren"
        '
        'Main_TSMI_RotateLeft
        '
        Me.Main_TSMI_RotateLeft.Name = "Main_TSMI_RotateLeft"
        Me.Main_TSMI_RotateLeft.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_RotateLeft.Text = "Links rotieren"
        '
        'Main_Separator2
        '
        Me.Main_Separator2.Name = "Main_Separator2"
        Me.Main_Separator2.Size = New System.Drawing.Size(201, 6)
        '
        'Main_TSMI_SwitchBGColor
        '
        Me.Main_TSMI_SwitchBGColor.Name = "Main_TSMI_SwitchBGColor"
        Me.Main_TSMI_SwitchBGColor.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_SwitchBGColor.Text = "Hintergrund umschalten"
        '
        'Main_Separator3
        '
        Me.Main_Separator3.Name = "Main_Separator3"
        Me.Main_Separator3.Size = New System.Drawing.Size(201, 6)
        '
        'Main_TSMI_ClearCache
        '
        Me.Main_TSMI_ClearCache.Name = "Main_TSMI_ClearCache"
        Me.Main_TSMI_ClearCache.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_ClearCache.Text = "Cache leeren"
        '
        'Main_Separator4
        '
        Me.Main_Separator4.Name = "Main_Separator4"
        Me.Main_Separator4.Size = New System.Drawing.Size(201, 6)
        '
        'Main_TSCB_ScreenSelect
        '
        Me.Main_TSCB_ScreenSelect.Items.AddRange(New Object() {"Automatisch", "Gesamter Anzeigebereich"})
        Me.Main_TSCB_ScreenSelect.Name = "Main_TSCB_ScreenSelect"
        Me.Main_TSCB_ScreenSelect.Size = New System.Drawing.Size(121, 23)
        '
        'Main_TSMI_NextScreen
        '
        Me.Main_TSMI_NextScreen.Name = "Main_TSMI_NextScreen"
        Me.Main_TSMI_NextScreen.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_NextScreen.Text = "Nach rechts"
        '
        'Main_TSMI_PreviousScreen
        '
        Me.Main_TSMI_PreviousScreen.Name = "Main_TSMI_PreviousScreen"
        Me.Main_TSMI_PreviousScreen.Size = New System.Drawing.Size(204, 22)
        Me.Main_TSMI_PreviousScreen.Text = "Nach links"
        '
        'Form_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(343, 175)
        Me.Controls.Add(Me.PictureBox_Main)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Form_Main"
        CType(Me.PictureBox_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip_Main.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox_Main As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip_Main As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Main_TSMI_RotateRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_TSMI_RotateLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_Separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Main_TSMI_ClearCache As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_TSMI_Rotate180 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_TSMI_RotateNormal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_TSMI_CurrentPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Main_TSMI_SwitchBGColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_Separator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Main_Separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Main_TSCB_ScreenSelect As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents Main_TSMI_NextScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Main_TSMI_PreviousScreen As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
