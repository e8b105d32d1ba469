<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTraceLog
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
  Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
  Friend WithEvents rtbTraceLog As System.Windows.Forms.RichTextBox
  Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
  Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tsbShowLowLevelTrace As System.Windows.Forms.ToolStripButton
  Friend WithEvents EventLog1 As System.Diagnostics.EventLog
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tsbCronologicalOrederLog As System.Windows.Forms.ToolStripButton
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTraceLog))
    Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
    Me.rtbTraceLog = New System.Windows.Forms.RichTextBox
    Me.ToolStrip = New System.Windows.Forms.ToolStrip
    Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton
    Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton
    Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
    Me.tsbShowLowLevelTrace = New System.Windows.Forms.ToolStripButton
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
    Me.tsbCronologicalOrederLog = New System.Windows.Forms.ToolStripButton
    Me.EventLog1 = New System.Diagnostics.EventLog
    Me.ToolStrip.SuspendLayout()
    CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'SaveFileDialog1
    '
    resources.ApplyResources(Me.SaveFileDialog1, "SaveFileDialog1")
    '
    'rtbTraceLog
    '
    Me.rtbTraceLog.AccessibleDescription = Nothing
    Me.rtbTraceLog.AccessibleName = Nothing
    resources.ApplyResources(Me.rtbTraceLog, "rtbTraceLog")
    Me.rtbTraceLog.BackColor = System.Drawing.Color.AliceBlue
    Me.rtbTraceLog.BackgroundImage = Nothing
    Me.rtbTraceLog.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.rtbTraceLog.DetectUrls = False
    Me.rtbTraceLog.Name = "rtbTraceLog"
    Me.rtbTraceLog.ReadOnly = True
    '
    'ToolStrip
    '
    Me.ToolStrip.AccessibleDescription = Nothing
    Me.ToolStrip.AccessibleName = Nothing
    resources.ApplyResources(Me.ToolStrip, "ToolStrip")
    Me.ToolStrip.BackgroundImage = Nothing
    Me.ToolStrip.Font = Nothing
    Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenToolStripButton, Me.SaveToolStripButton, Me.ToolStripSeparator1, Me.tsbShowLowLevelTrace, Me.ToolStripSeparator2, Me.tsbCronologicalOrederLog})
    Me.ToolStrip.Name = "ToolStrip"
    '
    'NewToolStripButton
    '
    Me.NewToolStripButton.AccessibleDescription = Nothing
    Me.NewToolStripButton.AccessibleName = Nothing
    resources.ApplyResources(Me.NewToolStripButton, "NewToolStripButton")
    Me.NewToolStripButton.BackgroundImage = Nothing
    Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.NewToolStripButton.Name = "NewToolStripButton"
    '
    'OpenToolStripButton
    '
    Me.OpenToolStripButton.AccessibleDescription = Nothing
    Me.OpenToolStripButton.AccessibleName = Nothing
    resources.ApplyResources(Me.OpenToolStripButton, "OpenToolStripButton")
    Me.OpenToolStripButton.BackgroundImage = Nothing
    Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.OpenToolStripButton.Name = "OpenToolStripButton"
    '
    'SaveToolStripButton
    '
    Me.SaveToolStripButton.AccessibleDescription = Nothing
    Me.SaveToolStripButton.AccessibleName = Nothing
    resources.ApplyResources(Me.SaveToolStripButton, "SaveToolStripButton")
    Me.SaveToolStripButton.BackgroundImage = Nothing
    Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.SaveToolStripButton.Name = "SaveToolStripButton"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.AccessibleDescription = Nothing
    Me.ToolStripSeparator1.AccessibleName = Nothing
    resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    '
    'tsbShowLowLevelTrace
    '
    Me.tsbShowLowLevelTrace.AccessibleDescription = Nothing
    Me.tsbShowLowLevelTrace.AccessibleName = Nothing
    resources.ApplyResources(Me.tsbShowLowLevelTrace, "tsbShowLowLevelTrace")
    Me.tsbShowLowLevelTrace.BackgroundImage = Nothing
    Me.tsbShowLowLevelTrace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.tsbShowLowLevelTrace.Name = "tsbShowLowLevelTrace"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.AccessibleDescription = Nothing
    Me.ToolStripSeparator2.AccessibleName = Nothing
    resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    '
    'tsbCronologicalOrederLog
    '
    Me.tsbCronologicalOrederLog.AccessibleDescription = Nothing
    Me.tsbCronologicalOrederLog.AccessibleName = Nothing
    resources.ApplyResources(Me.tsbCronologicalOrederLog, "tsbCronologicalOrederLog")
    Me.tsbCronologicalOrederLog.BackgroundImage = Nothing
    Me.tsbCronologicalOrederLog.Name = "tsbCronologicalOrederLog"
    '
    'EventLog1
    '
    Me.EventLog1.SynchronizingObject = Me
    '
    'frmTraceLog
    '
    Me.AccessibleDescription = Nothing
    Me.AccessibleName = Nothing
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackgroundImage = Nothing
    Me.Controls.Add(Me.rtbTraceLog)
    Me.Controls.Add(Me.ToolStrip)
    Me.Font = Nothing
    Me.Name = "frmTraceLog"
    Me.ToolStrip.ResumeLayout(False)
    Me.ToolStrip.PerformLayout()
    CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
