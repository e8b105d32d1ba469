<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSelectreadingPeriod
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSelectreadingPeriod))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.buttOK = New System.Windows.Forms.Button()
        Me.buttCancel = New System.Windows.Forms.Button()
        Me.pnlDtpReadingsOf = New System.Windows.Forms.GroupBox()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlDtpReadingsOf.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.buttOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.buttCancel, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'buttOK
        '
        resources.ApplyResources(Me.buttOK, "buttOK")
        Me.buttOK.Name = "buttOK"
        '
        'buttCancel
        '
        resources.ApplyResources(Me.buttCancel, "buttCancel")
        Me.buttCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttCancel.Name = "buttCancel"
        '
        'pnlDtpReadingsOf
        '
        Me.pnlDtpReadingsOf.Controls.Add(Me.dtpFrom)
        Me.pnlDtpReadingsOf.Controls.Add(Me.label4)
        Me.pnlDtpReadingsOf.Controls.Add(Me.label3)
        Me.pnlDtpReadingsOf.Controls.Add(Me.dtpTo)
        resources.ApplyResources(Me.pnlDtpReadingsOf, "pnlDtpReadingsOf")
        Me.pnlDtpReadingsOf.Name = "pnlDtpReadingsOf"
        Me.pnlDtpReadingsOf.TabStop = False
        '
        'dtpFrom
        '
        resources.ApplyResources(Me.dtpFrom, "dtpFrom")
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.MaxDate = New Date(2021, 9, 27, 0, 0, 0, 0)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Value = New Date(2021, 9, 27, 0, 0, 0, 0)
        '
        'label4
        '
        resources.ApplyResources(Me.label4, "label4")
        Me.label4.Name = "label4"
        '
        'label3
        '
        resources.ApplyResources(Me.label3, "label3")
        Me.label3.Name = "label3"
        '
        'dtpTo
        '
        resources.ApplyResources(Me.dtpTo, "dtpTo")
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.MaxDate = New Date(2021, 9, 28, 14, 12, 7, 0)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Value = New Date(2021, 9, 27, 0, 0, 0, 0)
        '
        'dlgSelectreadingPeriod
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.pnlDtpReadingsOf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSelectreadingPeriod"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlDtpReadingsOf.ResumeLayout(False)
        Me.pnlDtpReadingsOf.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents buttOK As System.Windows.Forms.Button
    Friend WithEvents buttCancel As System.Windows.Forms.Button
    Private WithEvents pnlDtpReadingsOf As System.Windows.Forms.GroupBox
    Private WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents dtpTo As System.Windows.Forms.DateTimePicker

End Class
