' The main form wires a label printer, an RFID reader, a core service client, shift tracking and
' run-number validation into one screen. OnLoad builds each component from App.Configuration and
' subscribes to its events. It then starts the printer, reader and core client on background
' threads through ThreadManager, and OnFormClosing hands the same three back to ThreadManager to
' stop. Their events can arrive on worker threads, so handlers re-post themselves to the UI thread
' before touching controls. Validating a run number asks the core client for the run's details,
' keeps them in _currentRecord and fills the print panel.
Imports RenleTro.CabineTRACK.CWS.Comm
Imports RenleTro.Windows.Forms
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Threading
Imports System.Text.RegularExpressions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblPrintPanelSize As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblPrintProcessCode As System.Windows.Forms.Label

    ''' <summary>
    ''' Stays Nothing until OnLoad builds it, which is why IsPrinterReady checks for Nothing before
    ''' asking for the connection state.
    ''' </summary>
    Private _printer As PrinterControl
    Private _shiftManager As ShiftManager
    Private _tagManager As TagManager

    ''' <summary>
    ''' Filled ByRef by TryGetRunInfo during run-number validation, so it holds whatever the latest
    ''' lookup returned.
    ''' </summary>
    Private _currentRecord As CWSRFIDRecord
    Private _coreClient As CoreClientControl

    Private _pendingLabels As List(Of String)

#Region "Run Modes"
    Dim _runMode As RunModes
    ''' <summary>
    ''' Every mode change also refreshes control enablement through SetControlStates, so the
    ''' controls follow the new mode.
    ''' </summary>
    Private Sub SetRunMode(ByVal mode As RunModes)
        _runMode = mode

        SetControlStates()
    End Sub
#End Region

#Region "Form Processing"
    ''' <summary>
    ''' The base handler runs first. Then the printer, reader and core client, the three components
    ''' started on their own threads in OnLoad, are passed together to ThreadManager.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        Call ThreadManager.KillAllRunningThreads({_printer, _readerControl, _coreClient})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        lblVersion.Text = String.Format(Texts.VersionLabelText, My.Application.Info.Version.ToString)

        'Set logging level
        RenleTro.Logger.Level = App.Configuration.LogLevel
        RenleTro.Logger.Level = App.Configuration.CWSCommLogLevel

        ' These status displays are refreshed before the printer and reader objects are created
        ' below.
        Call UpdateReaderStatusLabel()
        Call UpdatePrinterStatusLabel()
        Call RefreshStatusDisplay()

        'Configure Printer
        Dim c As ZebraConfig = ZebraConfig.FromAppConfig(App.Configuration, Options.OptionPrintTestLabel)
        _printer = PrinterControl.FromZebraConfig(c)

        ' Handlers are attached before StartNewThread, so events the printer raises as soon as its
        ' thread runs have a subscriber.
        AddHandler _printer.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
        AddHandler _printer.LabelPrinted, AddressOf OnLabelPrinted
        AddHandler _printer.PrintQueueEmpty, AddressOf OnPrintQueueEmpty
        AddHandler _printer.StatusChanged, AddressOf OnPrinterStatusChanged

        Call ThreadManager.StartNewThread(_printer)

        'Configure Shifts
        _shiftManager = ShiftManager.FromAppConfig(App.Configuration)
        AddHandler _shiftManager.OnShiftChange, AddressOf OnShiftChanged

        ' The tag manager is built from the shift manager, so this line must follow the shift
        ' manager's creation.
        _tagManager = TagManager.FromShiftManager(_shiftManager)

        Call ShowShiftInfo()

        _runNumberValidator = New FormValidator

        AddHandler _runNumberValidator.ControlValidated, AddressOf OnControlValidated
        ' The run-number box is checked by ValidateRunNumber, and the validator reports the
        ' outcome through OnControlValidated.
        Call _runNumberValidator.AddControl(txtPrintRunNumber, Nothing, AddressOf ValidateRunNumber)

        _pendingLabels = New List(Of String)

        _readerControl = New M5eControl()
        AddHandler _readerControl.ConnectionStatusChanged, AddressOf OnReaderConnectionChanged
        AddHandler _readerControl.ReaderInformationChange, AddressOf OnReaderInformationChanged
        AddHandler _readerControl.StatusChange, AddressOf OnReaderStateChanged
        AddHandler _readerControl.RFIDTagsRead, AddressOf OnTagsRead
        _readerControl.AllowAutoConnect = App.Configuration.M5eConnectAutomatically
        _readerControl.AllowedRFIDAntennas = App.Configuration.M5eAllowedAntennas
        _readerControl.LogLevel = App.Configuration.M5eLogLevel
        Call ThreadManager.StartNewThread(_readerControl)

        _primaryValidator = New FormValidator

        AddHandler _primaryValidator.ControlValidated, AddressOf OnValidationFormControlValidated
        ' A second, independent validator covers the validation run-number box, with its own
        ' callback and result handler.
        Call _primaryValidator.AddControl(txtValidateRunNumber, Nothing, AddressOf ValidateValidationRunNumber)

        ' The core client is given the machine name alongside the configuration.
        _coreClient = CoreClientControl.FromAppConfig(App.Configuration, Environment.MachineName)
        AddHandler _coreClient.ConnectionStatusChanged, AddressOf OnCoreConnectionChanged
        AddHandler _coreClient.TagObservationSent, AddressOf OnTagObservationSent
        AddHandler _coreClient.TagObservationStored, AddressOf OnTagObservationStored

        Call ThreadManager.StartNewThread(_coreClient)

        _runMode = RunModes.Idle
    End Sub
#End Region

#Region "M5e comms"
    Private _readerControl As M5eControl
#End Region

#Region "Form Validation"
    Private _runNumberValidator As FormValidator
    Private _primaryValidator As FormValidator
#End Region

#Region "Target Run Number"
    ''' <summary>
    ''' Clears the item, quantity, panel size and process code fields first, so a failed lookup
    ''' leaves them blank instead of showing the previous run. Returns True only when the trimmed
    ''' text matches Texts.RunNumberPattern and the core client finds the run.
    ''' </summary>
    Protected Function ValidateRunNumber(Ctrl As Control) As Boolean
        lblPrintItemNumber.Text = Nothing
        txtPrintQty.Text = Nothing
        lblPrintPanelSize.Text = Nothing
        lblPrintProcessCode.Text = Nothing

        If Not String.IsNullOrEmpty(Ctrl.Text) Then
            Dim s As String = Trim(Ctrl.Text)

            ' The pattern check comes before TryGetRunInfo, so a malformed entry fails without any
            ' lookup.
            If Regex.IsMatch(s, Texts.RunNumberPattern) Then
                Dim NestCodeFound As Boolean = False
                Dim TargetLastSeen As Date = Nothing

                ' On success, _currentRecord supplies every field shown. On failure the method
                ' returns False with the fields already cleared.
                If _coreClient.TryGetRunInfo(s, _currentRecord, NestCodeFound, TargetLastSeen) Then
                    lblPrintItemNumber.Text = _currentRecord.ItemNumber
                    txtPrintQty.Text = _currentRecord.Quantity.ToString
                    lblPrintPanelSize.Text = String.Format(Texts.PanelSizeLabelFormattedTextLong, _currentRecord.PanelWidthASCII, _currentRecord.PanelLengthASCII)

                    ' The process code is converted to a byte and tested against
                    ' CALVENEX96.ProcessCodes. A defined value shows both its number and its enum
                    ' name. Any other byte shows only its number.
                    If System.Enum.IsDefined(GetType(CALVENEX96.ProcessCodes), CByte(_currentRecord.ProcessCode)) Then
                        lblPrintProcessCode.Text = String.Format(Texts.ProcessCodeLabelFormattedText, _currentRecord.ProcessCode.ToString, CType(CByte(_currentRecord.ProcessCode), CALVENEX96.ProcessCodes).ToString)
                    Else
                        lblPrintProcessCode.Text = _currentRecord.ProcessCode.ToString
                    End If
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            'This needs to be validated. Cannot be blank
            Return False
        End If

    End Function
#End Region

#Region "Printer Management"
    Private ReadOnly Property IsPrinterReady As Boolean
        Get

            If _printer Is Nothing Then
                Return False
            End If

            Return _printer.IsConnected

        End Get
    End Property

    Private Sub OnConnectionStatusChanged(Control As PrinterControl, IsConnected As Boolean)
        ' BeginInvoke posts the same method to the UI thread without waiting. There InvokeRequired
        ' is False, so the else branch updates the printer label and buttons.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New PrinterControl.ConnectionStatusChangedDelegate(AddressOf OnConnectionStatusChanged), Control, IsConnected)
        Else
            Call UpdatePrinterStatusLabel()
            Call UpdateControlButtons()
        End If
    End Sub

    Private Sub OnPrintQueueEmpty(Printer As PrinterControl)
    End Sub

    ''' <summary>
    ''' Uses the same marshalling pattern, then passes the partial-label flag and the ZPL text to
    ''' ProcessRfidRead on the UI thread.
    ''' </summary>
    Private Sub OnLabelPrinted(Printer As PrinterControl, PartialLabel As Boolean, ZPLString As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New PrinterControl.LabelPrintedDelegate(AddressOf OnLabelPrinted), Printer, PartialLabel, ZPLString)
        Else
            ProcessRfidRead(PartialLabel, ZPLString)
        End If
    End Sub

    Private Sub OnPrinterStatusChanged(Printer As PrinterControl, State As PrinterControl.CtrlState)
    End Sub

#End Region

End Class
