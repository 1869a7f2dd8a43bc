' Handles the options side of the main window: the reader status label, the drop-down menu, a
' password-gated options dialog, and blinking tab headers driven by a timer. OnOptionsClick
' records configuration values before showing frmOptions and compares them afterwards, so only
' settings that differ reconnect the printer, rebuild the shift and tag managers, or reconnect and
' reconfigure the reader. PrintRun pairs a record with target and printed counts, and the enums
' name printing and run states.
Option Compare Text
Option Strict On
Option Explicit On

Imports RenleTro.ThingMagic
Imports RenleTro.ThingMagic.Base
Imports RenleTro.ThingMagic.ReaderProvider
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CWS.Comm

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' With no reader control, the label shows the password constant on red with black text;
    ''' otherwise it shows the reader's own password, green with white text when connected.
    ''' </summary>
    Private Sub UpdateReaderStatusLabel()
        Dim Connected As Boolean = False
        Dim CurrentPassword As String = PASSWORD_PROTECTED_SETTING_PASSWORD
        If _readerControl IsNot Nothing Then
            Connected = IsReaderConnected
            CurrentPassword = _readerControl.Password
        End If

        lblReaderStatus.Text = RFID_ADMIN_PASS_LBL & CurrentPassword
        lblReaderStatus.ForeColor = If(Connected, Color.White, Color.Black)
        lblReaderStatus.BackColor = If(Connected, Color.Green, Color.Red)
    End Sub

    Private Sub ShowPrintMenu(sender As Object, e As EventArgs) Handles btnMenu.Click
        ' Converts the button's bottom-left corner to screen coordinates so the menu opens just
        ' below the button.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(0, btnMenu.Height)), ToolStripDropDownDirection.BelowRight)
    End Sub

    Private Sub OnMenuItemClick(sender As Object, e As EventArgs)
        SetupDBTables(Me)
    End Sub

    Private Sub OnOptionsClick(sender As Object, e As EventArgs) Handles mnuOptions.Click
        Dim IsCancelled As Boolean = False
        ' A wrong password still opens the dialog, only with master configuration turned off; only
        ' cancelling the password prompt skips it.
        Dim ConfigureMasterEnabled As Boolean = CheckPasswordEntry(App.Configuration.ConfigurationPassword, IsCancelled)

        If IsCancelled Then Exit Sub

        Using frmOptionsInst As New frmOptions(ConfigureMasterEnabled = True)
            ' These copies are compared with App.Configuration after the dialog closes, so each
            ' reconnect or rebuild below runs only for a changed value.
            Dim PrintVolts As Double = App.Configuration.PrintVolts
            Dim PrinterAddress As String = App.Configuration.PrinterIPAddress
            Dim PrinterCol As Byte = App.Configuration.PrinterColorMode
            Dim Colors As Byte = App.Configuration.PrinterColors
            Dim ColorResid As Byte = App.Configuration.PrinterColorOnResidue
            Dim Shift1Start As TimeSpan = App.Configuration.Shift1StartTime
            Dim Shift2Start As TimeSpan = App.Configuration.Shift2StartTime
            Dim Shift3Start As TimeSpan = App.Configuration.Shift3StartTime

            frmOptionsInst.ShowDialog()

            If App.Configuration.PrinterIPAddress <> PrinterAddress Then
                ' A new printer address means disconnecting, re-initialising with the new address
                ' and connecting again, in that order.
                _printer.Disconnect(0)
                _printer.InitializePrinter(App.Configuration.PrinterIPAddress)
                _printer.Connect()
            End If

            ' Changed shift times rebuild the shift manager, reattach OnShiftChanged, refresh the
            ' shift display, and build a TagManager on the new manager; the Else branch rebuilds
            ' TagManager for colour changes only, because this branch already did.
            If App.Configuration.Shift1StartTime <> Shift1Start OrElse App.Configuration.Shift2StartTime <> Shift2Start OrElse App.Configuration.Shift3StartTime <> Shift3Start Then
                _shiftManager = New ShiftManager(App.Configuration.Shift1StartTime, App.Configuration.Shift2StartTime, App.Configuration.Shift3StartTime)
                AddHandler _shiftManager.OnShiftChange, AddressOf OnShiftChanged
                ShowShiftInfo()
                _tagManager = New TagManager(_shiftManager)
            Else
                If App.Configuration.PrinterColorMode <> PrinterCol OrElse
                   App.Configuration.PrinterColors <> Colors OrElse
                   App.Configuration.PrinterColorOnResidue <> ColorResid Then

                    _tagManager = New TagManager(_shiftManager)
                End If
            End If

            ' Disconnects a configured reader that is offline or whose password no longer matches;
            ' the next block connects with the configured password whenever IsReaderSet is False.
            If _readerControl.IsReaderSet Then
                If Not IsReaderConnected OrElse
                    _readerControl.Password <> App.Configuration.M5e_LP_Password Then

                    _readerControl.Disconnect(0)
                End If
            End If

            If Not _readerControl.IsReaderSet Then
                _readerControl.Password = App.Configuration.M5e_LP_Password
                _readerControl.Connect()
            End If

            ' Voltage is pushed to the reader only when it differs from the value recorded before
            ' the dialog.
            If PrintVolts <> App.Configuration.PrintVolts Then
                _readerControl.PrinterVoltage = App.Configuration.PrintVolts
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog ends with OK and Security.EncryptStringSHA256 of the entry
    ''' equals the stored value. A mismatch shows a stop message and returns False with Cancelled
    ''' untouched, and any other dialog result sets Cancelled True, so callers must initialise
    ''' Cancelled themselves.
    ''' </summary>
    Protected Function CheckPasswordEntry(EncryptedValidPassword As String, Optional ByRef Cancelled As Boolean = False) As Boolean
        Dim Result As Boolean = False

        Using FrmEnterPass As New frmEnterPassword
            Dim FPR = FrmEnterPass.ShowDialog()
            If FPR = System.Windows.Forms.DialogResult.OK Then
                If Security.EncryptStringSHA256(FrmEnterPass.Password) = EncryptedValidPassword Then
                    Result = True
                Else
                    MessageBox.Show(InvalidPasswordText, InvalidPasswordTitle, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End If
            Else
                Cancelled = True
            End If
        End Using

        Return Result
    End Function

    Private Sub OnTabPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        ' Choosing a tab stops the blinking and clears the header colours of the newly selected
        ' tab, index 0 being the print labels tab and any other index the validation tab.
        tmrUpdateScanningIcon.Enabled = False

        If XtraTabControl1.SelectedTabPageIndex = 0 Then
            tbpPrintLabels.Appearance.Header.BackColor = Nothing
            tbpPrintLabels.Appearance.Header.BackColor2 = Nothing
        Else
            tbpValidationScan.Appearance.Header.BackColor = Nothing
            tbpValidationScan.Appearance.Header.BackColor2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each tick flips the selected tab's header between a red to dark red gradient and the default
    ''' colours, which makes it blink; the other tab is left as it is.
    ''' </summary>
    Private Sub UpdateTabColors(sender As Object, e As EventArgs) Handles tmrUpdateScanningIcon.Tick
        If XtraTabControl1.SelectedTabPageIndex = 0 Then
            If tbpPrintLabels.Appearance.Header.BackColor = Color.Red Then
                tbpPrintLabels.Appearance.Header.BackColor = Nothing
                tbpPrintLabels.Appearance.Header.BackColor2 = Nothing
            Else
                tbpPrintLabels.Appearance.Header.BackColor = Color.Red
                tbpPrintLabels.Appearance.Header.BackColor2 = Color.DarkRed
            End If
        Else
            If tbpValidationScan.Appearance.Header.BackColor = Color.Red Then
                tbpValidationScan.Appearance.Header.BackColor = Nothing
                tbpValidationScan.Appearance.Header.BackColor2 = Nothing
            Else
                tbpValidationScan.Appearance.Header.BackColor = Color.Red
                tbpValidationScan.Appearance.Header.BackColor2 = Color.DarkRed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds one record with its requested and printed counts; each display property returns an
    ''' empty string when the record is Nothing.
    ''' </summary>
    Public Class PrintRun
        Public CWSRec As CWSRFIDRecord
        Public PrintQuantity As Integer
        Public PrintedQty As Integer

        Public Sub New(CWSRec As CWSRFIDRecord, Qty As Integer)
            Me.CWSRec = CWSRec
            PrintQuantity = Qty
            PrintedQty = 0
        End Sub

        Public ReadOnly Property ItemNumber As String
            Get
                If CWSRec Is Nothing Then
                    Return ""
                Else
                    Return CWSRec.ItemNumber
                End If
            End Get
        End Property

        Public ReadOnly Property RunNumber As String
            Get
                If CWSRec Is Nothing Then
                    Return ""
                Else
                    Return CWSRec.RunNumber
                End If
            End Get
        End Property

        Public ReadOnly Property OrderNumber As String
            Get
                If CWSRec Is Nothing Then
                    Return ""
                Else
                    ' Only OrderNumberHigh is shown as the order number.
                    Return CWSRec.OrderNumberHigh.ToString()
                End If
            End Get
        End Property

        Public ReadOnly Property Dimension As String
            Get
                If CWSRec Is Nothing Then
                    Return ""
                Else
                    ' For example, width "24" and length "30" give "24 x 30".
                    Return String.Format("{0} x {1}", CWSRec.PanelWidthASCII, CWSRec.PanelLengthASCII)
                End If
            End Get
        End Property

        Public Function IsDone() As Boolean
            ' True once PrintedQty reaches or passes PrintQuantity: a quantity of 0 is done at
            ' once, and 3 printed of 5 is not.
            Return (PrintedQty < PrintQuantity) = False
        End Function
    End Class

    Public Enum PrintingLevel As Integer
        Idle = 0
        Printing = 1
        Paused = 2
        EncodingFailed = 3
        PrinterFailed = 4
        PrintComplete = 5
        Unknown = 6
    End Enum

    Protected Enum RunModes As Integer
        Idle = 0
        LabelPrinting = 1
        ValidateReadTags = 2
        Disconnected = -1
        ''' <summary>
        ''' Detection is another name for ValidateReadTags, so both have the value 2 and compare
        ''' equal.
        ''' </summary>
        Detection = ValidateReadTags
    End Enum

End Class
