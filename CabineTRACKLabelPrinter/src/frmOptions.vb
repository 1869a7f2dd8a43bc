''' <summary>
''' Modal dialog over the application settings (App.Configuration). The grid can be edited only
''' with master configuration enabled; OK then saves the settings, while Cancel reads them back
''' from the file, undoing any edits.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The grid and its two buttons are the whole dialog. The buttons' DialogResult values, set in
    ''' InitializeComponent, decide what OnFormClosed does.
    ''' </summary>
    Friend WithEvents pgSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' Kept so that OnFormClosed writes the settings only when the grid could be edited.
    ''' </summary>
    Private ReadOnly _configureMasterEnabled As Boolean

    Public Sub New(ByVal ConfigureMasterEnabled As Boolean)
        InitializeComponent()
        _configureMasterEnabled = ConfigureMasterEnabled
        pgSettings.SelectedObject = App.Configuration
        pgSettings.Enabled = ConfigureMasterEnabled
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The base handler runs first, so any FormClosed subscribers run before the settings are
        ' read back or written.
        MyBase.OnFormClosed(e)

        ' Closing other than with OK counts as Cancel.
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then
            App.Configuration.Read()
        ElseIf _configureMasterEnabled Then
            ' With master configuration off, OK neither writes nor reads back, so the settings are
            ' left as they are.
            App.Configuration.Write()
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pgSettings = New System.Windows.Forms.PropertyGrid()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        Me.pgSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnOK.Location = New System.Drawing.Point(316, 8)
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.Location = New System.Drawing.Point(397, 8)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.pnlButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnCancel})
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Size = New System.Drawing.Size(484, 40)
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(484, 520)
        Me.Controls.Add(Me.pgSettings)
        Me.Controls.Add(Me.pnlButtons)
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
