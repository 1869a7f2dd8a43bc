' Runs a label print run on the form. OnPrintStartClick builds a PrintRun from the current record
' and the quantity text, sets up the tag manager and prints one label. ProcessRfidRead takes each
' read result. It logs it, counts a good label, writes a tag observation and then finishes, prints
' the next label or stops with a message. Start, the pause button and each read outcome change
' _printingLevel, which decides whether another label is printed. ShowMessage stores message
' fields that LoadPanel then reads onto an in-form notification panel.
Imports DevExpress.XtraEditors
Imports RenleTro.CabineTRACK.CWS.Comm
Imports Westwind.Utilities
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Class Variables"
    ''' <summary>
    ''' Set only by OnPrintStartClick; ProcessRfidRead and PrintLabel both read it, so a run must be
    ''' started before either is called.
    ''' </summary>
    Private _currentRun As PrintRun
    ''' <summary>
    ''' Decides, in ProcessRfidRead, whether a good read triggers the next PrintLabel; start, the
    ''' pause button, mode changes and every read outcome overwrite it.
    ''' </summary>
    Private _printingLevel As PrintingLevel
    ''' <summary>
    ''' These message fields carry values from ShowMessage to LoadPanel, which takes no parameters.
    ''' </summary>
    Private _messageText As String
    Private _messageButtons As System.Windows.Forms.MessageBoxButtons
    Private _messageIcon As System.Windows.Forms.MessageBoxIcon
    Private _messageDefaultButton As System.Windows.Forms.MessageBoxDefaultButton
    Private _messageOptions As System.Windows.Forms.MessageBoxOptions
#End Region

#Region "Class Methods"

    Private Sub OnPrintStartClick(sender As Object, e As EventArgs) Handles btnPrintStart.Click
        ' Integer.Parse throws FormatException when the quantity text is empty or not a whole
        ' number, so the quantity must be valid before start.
        _currentRun = New PrintRun(_currentRecord, Integer.Parse(txtPrintQty.Text))
        DisablePrintControls()
        ' Item number and process code are set before PrintLabel asks _tagManager for the first
        ' tag.
        _tagManager.ItemNumber = _currentRun.ItemNumber
        ' CByte throws OverflowException for a numeric process code outside 0 to 255.
        _tagManager.ProcessCode = CByte(_currentRecord.ProcessCode)
        btnPrintStart.Enabled = EmbeddedData.ReadInt32(2736) <> 0
        btnPrintPause.Text = StringResources.GetString(2656)
        Panel2.Enabled = EmbeddedData.ReadInt32(2740) <> 0
        ProgressBarControl1.Position = EmbeddedData.ReadInt32(2744)
        ' The maximum equals the requested quantity, and ProcessRfidRead sets the position to
        ' PrintedQty, so the bar fills as the run completes.
        ProgressBarControl1.Properties.Maximum = _currentRun.PrintQuantity
        lblPrintingLabels.Text = String.Format(StringResources.GetString(3845), _currentRun.PrintQuantity)
        _printingLevel = CType(EmbeddedData.ReadInt32(2748), PrintingLevel)
        ' Only the first label is printed here; ProcessRfidRead prints the later ones.
        PrintLabel()
        UpdateControlButtons()
    End Sub

    Private Sub OnPrintLevelClick(sender As Object, e As EventArgs) Handles btnPrintPause.Click
        Dim level As PrintingLevel = _printingLevel
        ' The current level is checked against two embedded values. One match sets a new level and
        ' keeps the text; the other sets a level, prints one label and restores the start-time
        ' button text. Any other level leaves everything unchanged.
        If CInt(level) <> EmbeddedData.ReadInt32(2752) Then
            If CInt(level) = EmbeddedData.ReadInt32(2756) Then
                _printingLevel = CType(EmbeddedData.ReadInt32(2760), PrintingLevel)
                PrintLabel()
                btnPrintPause.Text = StringResources.GetString(2656)
            End If
        Else
            _printingLevel = CType(EmbeddedData.ReadInt32(2764), PrintingLevel)
            btnPrintPause.Text = StringResources.GetString(2963)
        End If
    End Sub

    Private Sub OnAutoPrintToggled(sender As Object, e As EventArgs)
        ' The flag comes from embedded data, not from the sender's state.
        SetPrintMode(EmbeddedData.ReadInt32(2768) <> 0)
    End Sub

    ''' <summary>
    ''' Both paths reset the level and the panel and move focus to the run number box. With enable
    ''' true the run number and quantity are cleared; otherwise start is enabled only if the run
    ''' number validator accepts the current input.
    ''' </summary>
    Private Sub SetPrintMode(enable As Boolean)
        _printingLevel = CType(EmbeddedData.ReadInt32(2772), PrintingLevel)
        Panel2.Enabled = EmbeddedData.ReadInt32(2776) <> 0
        If enable Then
            txtPrintRunNumber.Text = Nothing
            txtPrintQty.Text = Nothing
        Else
            btnPrintStart.Enabled = _runNumberValidator.IsValid
        End If
        txtPrintRunNumber.Focus()
    End Sub

    Private Sub UpdatePrinterStatusLabel()
        ' The fallback is the low byte of an embedded value; a non-null _printer replaces it with
        ' IsConnected.
        Dim printerAvailable As Boolean = (EmbeddedData.ReadInt32(2780) And &HFF) <> 0
        If _printer IsNot Nothing Then
            printerAvailable = _printer.IsConnected
        End If
        Dim statusFormat As String = StringResources.GetString(3894)
        Dim mode As String
        If Not printerAvailable Then
            mode = StringResources.GetString(3919)
        Else
            mode = StringResources.GetString(3936)
        End If
        Dim statusText As String = String.Format(statusFormat, mode)
        lblPrinterStatus.Text = statusText
        ' Available shows white on green, unavailable black on red.
        lblPrinterStatus.ForeColor = If(printerAvailable, Color.White, Color.Black)
        lblPrinterStatus.BackColor = If(printerAvailable, Color.Green, Color.Red)
    End Sub

    Private Sub ProcessRfidRead(success As Boolean, tagData As String)
        ' And does not short-circuit, so both operands are evaluated before the branch is chosen.
        If success And (If(String.IsNullOrEmpty(tagData), 1, 0) = EmbeddedData.ReadInt32(2784)) Then
            Dim logRecord As RFIDPrintLogRecord = RFIDPrintLogRecord.Parse(tagData)
            Dim level As Integer = EmbeddedData.ReadInt32(2788)
            Dim message As String = StringResources.GetString(3951)
            Dim args As Object() = New Object(EmbeddedData.ReadInt32(2792) - 1) {}
            args(EmbeddedData.ReadInt32(2796)) = logRecord.ToString()
            RenleTro.Logger.Log(CType(level, RenleTro.Logger.LogLevel), message, args)
            ' The case-insensitivity flag and the expected comparison result both come from
            ' embedded data; a mismatch, or no parsed record, takes the stop branch below.
            If logRecord IsNot Nothing AndAlso String.Compare(logRecord.RFIDStatus, StringResources.GetString(3996), EmbeddedData.ReadInt32(2800) <> 0) = EmbeddedData.ReadInt32(2804) Then
                _currentRun.PrintedQty += EmbeddedData.ReadInt32(2808)
                Dim tag As CALVENEX96
                ProgressBarControl1.Position = _currentRun.PrintedQty
                lblPrintStatus.ForeColor = Color.White
                ' PrintLabel strips this same resource string from the tag hex, so it is inserted
                ' back at an embedded offset before conversion. A Nothing result skips the
                ' observation.
                tag = CALVENEX96.TryConvertTagHexToCALVENEX96(logRecord.Data.Insert(EmbeddedData.ReadInt32(2812), StringResources.GetString(4013)))
                If tag IsNot Nothing Then
                    RecordTagObservation(tag)
                End If
                ' On completion the level is changed and both buttons are set; Return keeps the
                ' next label from printing.
                If _currentRun.IsDone() Then
                    _printingLevel = CType(EmbeddedData.ReadInt32(2816), PrintingLevel)
                    lblPrintStatus.ForeColor = Color.White
                    ShowMessage(StringResources.GetString(4016), CType(EmbeddedData.ReadInt32(2820), MessageBoxButtons), CType(EmbeddedData.ReadInt32(2824), MessageBoxIcon), CType(EmbeddedData.ReadInt32(2828), MessageBoxDefaultButton), CType(EmbeddedData.ReadInt32(2832), MessageBoxOptions))
                    btnPrintPause.Enabled = EmbeddedData.ReadInt32(2836) <> 0
                    btnPrintCancel.Enabled = EmbeddedData.ReadInt32(2840) <> 0
                    Return
                End If
                ' The shown count is PrintedQty plus an embedded offset, over the requested total.
                lblPrintingLabels.Text = String.Format(StringResources.GetString(4053), _currentRun.PrintedQty + EmbeddedData.ReadInt32(2844), _currentRun.PrintQuantity)
                ' A read prints the next label only while the level equals this embedded value.
                If CInt(_printingLevel) = EmbeddedData.ReadInt32(2848) Then
                    PrintLabel()
                End If
            Else
                ' This stop leaves the pause and cancel buttons unchanged, unlike the outer
                ' failure branch below.
                _printingLevel = CType(EmbeddedData.ReadInt32(2852), PrintingLevel)
                lblPrintStatus.ForeColor = Color.Red
                ShowMessage(StringResources.GetString(4106), CType(EmbeddedData.ReadInt32(2856), MessageBoxButtons), CType(EmbeddedData.ReadInt32(2860), MessageBoxIcon), CType(EmbeddedData.ReadInt32(2864), MessageBoxDefaultButton), CType(EmbeddedData.ReadInt32(2868), MessageBoxOptions))
            End If
        Else
            _printingLevel = CType(EmbeddedData.ReadInt32(2872), PrintingLevel)
            lblPrintStatus.ForeColor = Color.Red
            ShowMessage(StringResources.GetString(4238), CType(EmbeddedData.ReadInt32(2876), MessageBoxButtons), CType(EmbeddedData.ReadInt32(2880), MessageBoxIcon), CType(EmbeddedData.ReadInt32(2884), MessageBoxDefaultButton), CType(EmbeddedData.ReadInt32(2888), MessageBoxOptions))
            btnPrintPause.Enabled = EmbeddedData.ReadInt32(2892) <> 0
            btnPrintCancel.Enabled = EmbeddedData.ReadInt32(2896) <> 0
        End If
    End Sub

    Private Sub PrintLabel()
        Dim tagList As String = _tagManager.GetNextTag().GetTagHex()
        ' With the configuration flag set, one resource substring is replaced by another in the
        ' hex.
        If App.Configuration.LabelTagUMIBitSet Then
            tagList = tagList.Replace(StringResources.GetString(4301), StringResources.GetString(4312))
        End If
        ' The insertion in ProcessRfidRead mirrors this removal.
        tagList = tagList.Replace(StringResources.GetString(4013), "")
        Dim labelData As String = ZebraConfig.BuildLabel(tagList, _currentRun.RunNumber, _currentRun.OrderNumber, _currentRun.Dimension)
        ' The messages are already concatenated, so each call passes an empty argument array sized
        ' by embedded data.
        RenleTro.Logger.Log(CType(EmbeddedData.ReadInt32(2900), RenleTro.Logger.LogLevel), String.Concat(StringResources.GetString(4323), tagList), New Object(EmbeddedData.ReadInt32(2904) - 1) {})
        RenleTro.Logger.Log(CType(EmbeddedData.ReadInt32(2908), RenleTro.Logger.LogLevel), String.Concat(StringResources.GetString(4350), labelData), New Object(EmbeddedData.ReadInt32(2912) - 1) {})
        _printer.Print(labelData)
    End Sub

    ''' <summary>
    ''' Fills the observation from the current record and station name, with type, reader id and
    ''' antenna from embedded data, and stamps local time. CType throws InvalidCastException when
    ''' the tag is not an EPCEncoding.
    ''' </summary>
    Private Sub RecordTagObservation(tag As IAWCTag)
        Dim observation As New TagObservation()
        observation.Timestamp = DateTime.Now
        observation.Warehouse = _currentRecord.WareHouse
        observation.RunNumber = _currentRecord.RunNumber
        observation.StationName = App.Configuration.StationName
        observation.ObsType = CType(EmbeddedData.ReadInt32(2916), TagObservation.ObservationType)
        observation.ReaderId = EmbeddedData.ReadInt32(2920)
        observation.Antenna = EmbeddedData.ReadInt32(2924)
        observation.SetTag(CType(tag, EPCEncoding))
        _coreClient.WriteObservation(observation)
    End Sub

    Private Sub ShowMessage(messageBoxText As String, buttons As MessageBoxButtons, messageIcon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton, options As MessageBoxOptions)
        _messageText = messageBoxText
        _messageButtons = buttons
        _messageIcon = messageIcon
        _messageDefaultButton = defaultButton
        _messageOptions = options
        LoadPanel()
        ' The panel is brought to the front before its visibility is set, so it draws above
        ' sibling controls.
        pnlPrintStatusNotification.BringToFront()
        pnlPrintStatusNotification.Visible = EmbeddedData.ReadInt32(2928) <> 0
    End Sub

    ''' <summary>
    ''' Only the notification panel's visibility changes here.
    ''' </summary>
    Private Sub DisablePrintControls()
        pnlPrintStatusNotification.Visible = EmbeddedData.ReadInt32(2932) <> 0
    End Sub

    ''' <summary>
    ''' Called before any ShowMessage, this shows Nothing text and the zero value of each enum.
    ''' </summary>
    Protected Sub LoadPanel()
        lblIcon.Image = MapMessageIconToResult(_messageIcon)
        lblPrintStatus.Text = _messageText
        lblPrintStatus.TextAlign = GetMessageAlignment(_messageOptions)
        ShowMessageButtons(_messageButtons, _messageDefaultButton)
    End Sub

#End Region

End Class
