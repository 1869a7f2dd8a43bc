<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.tbpPrintLabels = New DevExpress.XtraTab.XtraTabPage()
        Me.ppLoading = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.pnlPrintStatusNotification = New System.Windows.Forms.Panel()
        Me.lblIcon = New System.Windows.Forms.Label()
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblPrintStatus = New System.Windows.Forms.Label()
        Me.btnPrintStatusOK = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrintStatusCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrintStatusResume = New DevExpress.XtraEditors.SimpleButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPrintRunNumber = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblPrintItemNumber = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPrintQty = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblPrintPanelSize = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblPrintProcessCode = New System.Windows.Forms.Label()
        Me.btnPrintStart = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlPrintStatus = New System.Windows.Forms.Panel()
        Me.lblPrintingLabels = New System.Windows.Forms.Label()
        Me.ProgressBarControl1 = New DevExpress.XtraEditors.ProgressBarControl()
        Me.btnPrintPause = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrintCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.tbpValidationScan = New DevExpress.XtraTab.XtraTabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtValidateRunNumber = New System.Windows.Forms.TextBox()
        Me.btnValidateTagsStartStop = New System.Windows.Forms.Button()
        Me.lblValidateItemDescription = New System.Windows.Forms.Label()
        Me.pnlObsInfo = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblValidatePassCount = New System.Windows.Forms.Label()
        Me.lblValidateFailCount = New System.Windows.Forms.Label()
        Me.lblCurPalletCount = New System.Windows.Forms.Label()
        Me.lblValidateFullTagData = New System.Windows.Forms.Label()
        Me.lblTagData = New System.Windows.Forms.Label()
        Me.lblScanning = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblCurrentShift = New System.Windows.Forms.Label()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.lblPrinterStatus = New System.Windows.Forms.Label()
        Me.lblCoreStatus = New System.Windows.Forms.Label()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrUpdateScanningIcon = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.bgwRetrieveRFIDTable = New System.ComponentModel.BackgroundWorker()
        Me.XtraTabControl1.SuspendLayout()
        Me.tbpPrintLabels.SuspendLayout()
        Me.pnlPrintStatusNotification.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlPrintStatus.SuspendLayout()
        Me.tbpValidationScan.SuspendLayout()
        Me.pnlObsInfo.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.cmsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Controls.Add(Me.tbpPrintLabels)
        Me.XtraTabControl1.Controls.Add(Me.tbpValidationScan)
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.ItemSize = New System.Drawing.Size(140, 28)
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedIndex = 0
        Me.XtraTabControl1.Size = New System.Drawing.Size(800, 480)
        Me.XtraTabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.XtraTabControl1.TabIndex = 0
        '
        'tbpPrintLabels
        '
        Me.tbpPrintLabels.Controls.Add(Me.ppLoading)
        Me.tbpPrintLabels.Controls.Add(Me.pnlPrintStatusNotification)
        Me.tbpPrintLabels.Controls.Add(Me.Panel2)
        Me.tbpPrintLabels.Controls.Add(Me.pnlPrintStatus)
        Me.tbpPrintLabels.Location = New System.Drawing.Point(4, 32)
        Me.tbpPrintLabels.Name = "tbpPrintLabels"
        Me.tbpPrintLabels.Size = New System.Drawing.Size(792, 444)
        Me.tbpPrintLabels.TabIndex = 0
        Me.tbpPrintLabels.Text = "Print Labels"
        '
        'ppLoading
        '
        Me.ppLoading.Location = New System.Drawing.Point(296, 190)
        Me.ppLoading.Name = "ppLoading"
        Me.ppLoading.Size = New System.Drawing.Size(200, 60)
        Me.ppLoading.TabIndex = 3
        Me.ppLoading.Visible = False
        '
        'pnlPrintStatusNotification
        '
        Me.pnlPrintStatusNotification.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPrintStatusNotification.Controls.Add(Me.lblIcon)
        Me.pnlPrintStatusNotification.Controls.Add(Me.lblPrintStatus)
        Me.pnlPrintStatusNotification.Controls.Add(Me.btnPrintStatusOK)
        Me.pnlPrintStatusNotification.Controls.Add(Me.btnPrintStatusCancel)
        Me.pnlPrintStatusNotification.Controls.Add(Me.btnPrintStatusResume)
        Me.pnlPrintStatusNotification.Location = New System.Drawing.Point(8, 8)
        Me.pnlPrintStatusNotification.Name = "pnlPrintStatusNotification"
        Me.pnlPrintStatusNotification.Size = New System.Drawing.Size(776, 428)
        Me.pnlPrintStatusNotification.TabIndex = 2
        Me.pnlPrintStatusNotification.Visible = False
        '
        'lblIcon
        '
        Me.lblIcon.ImageList = Me.ilIcons
        Me.lblIcon.Location = New System.Drawing.Point(16, 16)
        Me.lblIcon.Name = "lblIcon"
        Me.lblIcon.Size = New System.Drawing.Size(64, 64)
        Me.lblIcon.TabIndex = 0
        '
        'ilIcons
        '
        Me.ilIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilIcons.ImageSize = New System.Drawing.Size(48, 48)
        Me.ilIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'lblPrintStatus
        '
        Me.lblPrintStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrintStatus.Location = New System.Drawing.Point(96, 16)
        Me.lblPrintStatus.Name = "lblPrintStatus"
        Me.lblPrintStatus.Size = New System.Drawing.Size(664, 330)
        Me.lblPrintStatus.TabIndex = 1
        Me.lblPrintStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPrintStatusOK
        '
        Me.btnPrintStatusOK.Location = New System.Drawing.Point(376, 370)
        Me.btnPrintStatusOK.Name = "btnPrintStatusOK"
        Me.btnPrintStatusOK.Size = New System.Drawing.Size(120, 40)
        Me.btnPrintStatusOK.TabIndex = 2
        Me.btnPrintStatusOK.Text = "OK"
        '
        'btnPrintStatusCancel
        '
        Me.btnPrintStatusCancel.Location = New System.Drawing.Point(504, 370)
        Me.btnPrintStatusCancel.Name = "btnPrintStatusCancel"
        Me.btnPrintStatusCancel.Size = New System.Drawing.Size(120, 40)
        Me.btnPrintStatusCancel.TabIndex = 3
        Me.btnPrintStatusCancel.Text = "Cancel"
        '
        'btnPrintStatusResume
        '
        Me.btnPrintStatusResume.Location = New System.Drawing.Point(632, 370)
        Me.btnPrintStatusResume.Name = "btnPrintStatusResume"
        Me.btnPrintStatusResume.Size = New System.Drawing.Size(120, 40)
        Me.btnPrintStatusResume.TabIndex = 4
        Me.btnPrintStatusResume.Text = "Resume"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.txtPrintRunNumber)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.lblPrintItemNumber)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.txtPrintQty)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.lblPrintPanelSize)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.lblPrintProcessCode)
        Me.Panel2.Controls.Add(Me.btnPrintStart)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(776, 240)
        Me.Panel2.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label1.Location = New System.Drawing.Point(16, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Run Number:"
        '
        'txtPrintRunNumber
        '
        Me.txtPrintRunNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPrintRunNumber.Location = New System.Drawing.Point(160, 16)
        Me.txtPrintRunNumber.Name = "txtPrintRunNumber"
        Me.txtPrintRunNumber.Size = New System.Drawing.Size(220, 26)
        Me.txtPrintRunNumber.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label3.Location = New System.Drawing.Point(16, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Item Number:"
        '
        'lblPrintItemNumber
        '
        Me.lblPrintItemNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrintItemNumber.Location = New System.Drawing.Point(160, 61)
        Me.lblPrintItemNumber.Name = "lblPrintItemNumber"
        Me.lblPrintItemNumber.Size = New System.Drawing.Size(400, 24)
        Me.lblPrintItemNumber.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label2.Location = New System.Drawing.Point(16, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Quantity:"
        '
        'txtPrintQty
        '
        Me.txtPrintQty.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPrintQty.Location = New System.Drawing.Point(160, 100)
        Me.txtPrintQty.Name = "txtPrintQty"
        Me.txtPrintQty.Size = New System.Drawing.Size(100, 26)
        Me.txtPrintQty.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label5.Location = New System.Drawing.Point(16, 145)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Panel Size:"
        '
        'lblPrintPanelSize
        '
        Me.lblPrintPanelSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrintPanelSize.Location = New System.Drawing.Point(160, 145)
        Me.lblPrintPanelSize.Name = "lblPrintPanelSize"
        Me.lblPrintPanelSize.Size = New System.Drawing.Size(400, 24)
        Me.lblPrintPanelSize.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label6.Location = New System.Drawing.Point(16, 187)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Process Code:"
        '
        'lblPrintProcessCode
        '
        Me.lblPrintProcessCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrintProcessCode.Location = New System.Drawing.Point(160, 187)
        Me.lblPrintProcessCode.Name = "lblPrintProcessCode"
        Me.lblPrintProcessCode.Size = New System.Drawing.Size(400, 24)
        Me.lblPrintProcessCode.TabIndex = 9
        '
        'btnPrintStart
        '
        Me.btnPrintStart.Enabled = False
        Me.btnPrintStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.btnPrintStart.Location = New System.Drawing.Point(600, 16)
        Me.btnPrintStart.Name = "btnPrintStart"
        Me.btnPrintStart.Size = New System.Drawing.Size(160, 70)
        Me.btnPrintStart.TabIndex = 10
        Me.btnPrintStart.Text = "Print"
        '
        'pnlPrintStatus
        '
        Me.pnlPrintStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPrintStatus.Controls.Add(Me.lblPrintingLabels)
        Me.pnlPrintStatus.Controls.Add(Me.ProgressBarControl1)
        Me.pnlPrintStatus.Controls.Add(Me.btnPrintPause)
        Me.pnlPrintStatus.Controls.Add(Me.btnPrintCancel)
        Me.pnlPrintStatus.Location = New System.Drawing.Point(8, 256)
        Me.pnlPrintStatus.Name = "pnlPrintStatus"
        Me.pnlPrintStatus.Size = New System.Drawing.Size(776, 140)
        Me.pnlPrintStatus.TabIndex = 1
        '
        'lblPrintingLabels
        '
        Me.lblPrintingLabels.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblPrintingLabels.Location = New System.Drawing.Point(16, 12)
        Me.lblPrintingLabels.Name = "lblPrintingLabels"
        Me.lblPrintingLabels.Size = New System.Drawing.Size(740, 24)
        Me.lblPrintingLabels.TabIndex = 0
        '
        'ProgressBarControl1
        '
        Me.ProgressBarControl1.Location = New System.Drawing.Point(16, 44)
        Me.ProgressBarControl1.Name = "ProgressBarControl1"
        Me.ProgressBarControl1.Size = New System.Drawing.Size(740, 30)
        Me.ProgressBarControl1.TabIndex = 1
        '
        'btnPrintPause
        '
        Me.btnPrintPause.Location = New System.Drawing.Point(508, 88)
        Me.btnPrintPause.Name = "btnPrintPause"
        Me.btnPrintPause.Size = New System.Drawing.Size(120, 36)
        Me.btnPrintPause.TabIndex = 2
        Me.btnPrintPause.Text = "Pause"
        '
        'btnPrintCancel
        '
        Me.btnPrintCancel.Location = New System.Drawing.Point(636, 88)
        Me.btnPrintCancel.Name = "btnPrintCancel"
        Me.btnPrintCancel.Size = New System.Drawing.Size(120, 36)
        Me.btnPrintCancel.TabIndex = 3
        Me.btnPrintCancel.Text = "Cancel"
        '
        'tbpValidationScan
        '
        Me.tbpValidationScan.Controls.Add(Me.Label4)
        Me.tbpValidationScan.Controls.Add(Me.txtValidateRunNumber)
        Me.tbpValidationScan.Controls.Add(Me.btnValidateTagsStartStop)
        Me.tbpValidationScan.Controls.Add(Me.lblValidateItemDescription)
        Me.tbpValidationScan.Controls.Add(Me.pnlObsInfo)
        Me.tbpValidationScan.Controls.Add(Me.lblValidateFullTagData)
        Me.tbpValidationScan.Controls.Add(Me.lblTagData)
        Me.tbpValidationScan.Controls.Add(Me.lblScanning)
        Me.tbpValidationScan.Location = New System.Drawing.Point(4, 32)
        Me.tbpValidationScan.Name = "tbpValidationScan"
        Me.tbpValidationScan.Size = New System.Drawing.Size(792, 444)
        Me.tbpValidationScan.TabIndex = 1
        Me.tbpValidationScan.Text = "Validation Scan"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label4.Location = New System.Drawing.Point(16, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Run Number:"
        '
        'txtValidateRunNumber
        '
        Me.txtValidateRunNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtValidateRunNumber.Location = New System.Drawing.Point(160, 16)
        Me.txtValidateRunNumber.Name = "txtValidateRunNumber"
        Me.txtValidateRunNumber.Size = New System.Drawing.Size(220, 26)
        Me.txtValidateRunNumber.TabIndex = 1
        '
        'btnValidateTagsStartStop
        '
        Me.btnValidateTagsStartStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnValidateTagsStartStop.Location = New System.Drawing.Point(400, 10)
        Me.btnValidateTagsStartStop.Name = "btnValidateTagsStartStop"
        Me.btnValidateTagsStartStop.Size = New System.Drawing.Size(140, 38)
        Me.btnValidateTagsStartStop.TabIndex = 2
        Me.btnValidateTagsStartStop.Text = "Start"
        '
        'lblValidateItemDescription
        '
        Me.lblValidateItemDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblValidateItemDescription.Location = New System.Drawing.Point(16, 60)
        Me.lblValidateItemDescription.Name = "lblValidateItemDescription"
        Me.lblValidateItemDescription.Size = New System.Drawing.Size(760, 30)
        Me.lblValidateItemDescription.TabIndex = 3
        '
        'pnlObsInfo
        '
        Me.pnlObsInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlObsInfo.Controls.Add(Me.Label7)
        Me.pnlObsInfo.Controls.Add(Me.lblValidatePassCount)
        Me.pnlObsInfo.Controls.Add(Me.lblValidateFailCount)
        Me.pnlObsInfo.Controls.Add(Me.lblCurPalletCount)
        Me.pnlObsInfo.Location = New System.Drawing.Point(16, 100)
        Me.pnlObsInfo.Name = "pnlObsInfo"
        Me.pnlObsInfo.Size = New System.Drawing.Size(760, 160)
        Me.pnlObsInfo.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(480, 24)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Pass / Fail"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblValidatePassCount
        '
        Me.lblValidatePassCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Bold)
        Me.lblValidatePassCount.Location = New System.Drawing.Point(8, 40)
        Me.lblValidatePassCount.Name = "lblValidatePassCount"
        Me.lblValidatePassCount.Size = New System.Drawing.Size(240, 100)
        Me.lblValidatePassCount.TabIndex = 1
        Me.lblValidatePassCount.Text = "0"
        Me.lblValidatePassCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblValidateFailCount
        '
        Me.lblValidateFailCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Bold)
        Me.lblValidateFailCount.Location = New System.Drawing.Point(248, 40)
        Me.lblValidateFailCount.Name = "lblValidateFailCount"
        Me.lblValidateFailCount.Size = New System.Drawing.Size(240, 100)
        Me.lblValidateFailCount.TabIndex = 2
        Me.lblValidateFailCount.Text = "0"
        Me.lblValidateFailCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurPalletCount
        '
        Me.lblCurPalletCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Bold)
        Me.lblCurPalletCount.Location = New System.Drawing.Point(504, 40)
        Me.lblCurPalletCount.Name = "lblCurPalletCount"
        Me.lblCurPalletCount.Size = New System.Drawing.Size(240, 100)
        Me.lblCurPalletCount.TabIndex = 3
        Me.lblCurPalletCount.Text = "0"
        Me.lblCurPalletCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblValidateFullTagData
        '
        Me.lblValidateFullTagData.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblValidateFullTagData.Location = New System.Drawing.Point(16, 272)
        Me.lblValidateFullTagData.Name = "lblValidateFullTagData"
        Me.lblValidateFullTagData.Size = New System.Drawing.Size(760, 28)
        Me.lblValidateFullTagData.TabIndex = 5
        '
        'lblTagData
        '
        Me.lblTagData.Font = New System.Drawing.Font("Consolas", 11.0!)
        Me.lblTagData.Location = New System.Drawing.Point(16, 308)
        Me.lblTagData.Name = "lblTagData"
        Me.lblTagData.Size = New System.Drawing.Size(760, 80)
        Me.lblTagData.TabIndex = 6
        '
        'lblScanning
        '
        Me.lblScanning.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblScanning.Location = New System.Drawing.Point(16, 400)
        Me.lblScanning.Name = "lblScanning"
        Me.lblScanning.Size = New System.Drawing.Size(760, 28)
        Me.lblScanning.TabIndex = 7
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblVersion, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCurrentShift, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblReaderStatus, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPrinterStatus, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCoreStatus, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnMenu, 5, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 480)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(800, 40)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'lblVersion
        '
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.TabIndex = 0
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentShift
        '
        Me.lblCurrentShift.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCurrentShift.Name = "lblCurrentShift"
        Me.lblCurrentShift.TabIndex = 1
        Me.lblCurrentShift.Text = "Shift"
        Me.lblCurrentShift.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReaderStatus
        '
        Me.lblReaderStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReaderStatus.Name = "lblReaderStatus"
        Me.lblReaderStatus.TabIndex = 2
        Me.lblReaderStatus.Text = "Reader"
        Me.lblReaderStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPrinterStatus
        '
        Me.lblPrinterStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinterStatus.Name = "lblPrinterStatus"
        Me.lblPrinterStatus.TabIndex = 3
        Me.lblPrinterStatus.Text = "Printer"
        Me.lblPrinterStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoreStatus
        '
        Me.lblCoreStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCoreStatus.Name = "lblCoreStatus"
        Me.lblCoreStatus.TabIndex = 4
        Me.lblCoreStatus.Text = "Core"
        Me.lblCoreStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMenu
        '
        Me.btnMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.TabIndex = 5
        Me.btnMenu.Text = "Menu"
        '
        'cmsMenu
        '
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuSep1, Me.mnuExit})
        Me.cmsMenu.Name = "cmsMenu"
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Text = "Options..."
        '
        'mnuSep1
        '
        Me.mnuSep1.Name = "mnuSep1"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "Exit"
        '
        'tmrUpdateScanningIcon
        '
        Me.tmrUpdateScanningIcon.Interval = 500
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 520)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "CabineTRACK Label Printer"
        Me.XtraTabControl1.ResumeLayout(False)
        Me.tbpPrintLabels.ResumeLayout(False)
        Me.pnlPrintStatusNotification.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlPrintStatus.ResumeLayout(False)
        Me.tbpValidationScan.ResumeLayout(False)
        Me.tbpValidationScan.PerformLayout()
        Me.pnlObsInfo.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.cmsMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents tbpValidationScan As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ppLoading As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents lblValidateItemDescription As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtValidateRunNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnValidateTagsStartStop As System.Windows.Forms.Button
    Friend WithEvents pnlObsInfo As System.Windows.Forms.Panel
    Friend WithEvents lblValidateFailCount As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblValidatePassCount As System.Windows.Forms.Label
    Friend WithEvents lblCurPalletCount As System.Windows.Forms.Label
    Friend WithEvents tbpPrintLabels As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblPrintItemNumber As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPrintRunNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnPrintStart As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtPrintQty As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlPrintStatus As System.Windows.Forms.Panel
    Friend WithEvents btnPrintCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintPause As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblPrintingLabels As System.Windows.Forms.Label
    Friend WithEvents ProgressBarControl1 As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents pnlPrintStatusNotification As System.Windows.Forms.Panel
    Friend WithEvents btnPrintStatusOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintStatusCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintStatusResume As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblIcon As System.Windows.Forms.Label
    Friend WithEvents lblPrintStatus As System.Windows.Forms.Label
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents lblValidateFullTagData As System.Windows.Forms.Label
    Friend WithEvents lblTagData As System.Windows.Forms.Label
    Friend WithEvents lblScanning As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCurrentShift As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblCoreStatus As System.Windows.Forms.Label
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents lblPrinterStatus As System.Windows.Forms.Label
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents tmrUpdateScanningIcon As System.Windows.Forms.Timer
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bgwRetrieveRFIDTable As System.ComponentModel.BackgroundWorker
End Class
