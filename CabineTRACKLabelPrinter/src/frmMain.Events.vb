' Handles events from the RFID reader control, the core client and the shift manager, and updates
' the form's status labels and validation display. Each handler checks InvokeRequired and re-posts
' itself with BeginInvoke, so the real work runs on the form's UI thread. Reader connection
' changes refresh the reader label, reset the reader and re-evaluate the buttons. Core client
' events rebuild the core status label. Tags read in Detection mode go to ProcessTags, which
' checks a single tag's item number against _expectedItemNumber and keeps running pass and fail
' totals.
Imports RenleTro
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.ConfigurationManagement
Imports RenleTro.CabineTRACK.CWS
Imports RenleTro.CabineTRACK.CWS.Comm
Imports RenleTro.CabineTRACK.CWS.Comm.Invocations
Imports RenleTro.CabineTRACK.CWS.Comm.Messages
Imports RenleTro.Labels
Imports RenleTro.MasterData
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.PrintedSGTIN
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ProcessTags compares each single recognized tag's item number with this value to decide pass
    ''' or fail.
    ''' </summary>
    Private _expectedItemNumber As String
    ''' <summary>
    ''' Running totals that add up across every ProcessTags call; nothing in this code resets them.
    ''' </summary>
    Private _passCount As Integer
    Private _failCount As Integer

#Region "M5e"

    Private Sub OnReaderConnectionChanged(e As Boolean)

        Try

            If Me.InvokeRequired Then
                ' BeginInvoke queues the same handler on the UI thread and returns at once. The
                ' queued call then sees InvokeRequired as False and takes the Else branch.
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf OnReaderConnectionChanged), e)
            Else

                ' The reader label is updated first, then the reader is reset, and only then are
                ' the buttons re-enabled from the new connection and printer state.
                Me.UpdateReaderStatusLabel()
                Me.ResetReader()
                Me.UpdateControlButtons()
            End If

        Catch ex As Exception
            ' Any exception from the status refresh or the reset is logged at Info level and not
            ' rethrown.
            Logger.Log(Renletro.Logger.LogLevel.Info, "A failure occured closing the main form following a connection loss to the Reader", ex.ToString())
        End Try
    End Sub

    Private Sub OnReaderStateChanged(sender As M5eControl, state As M5eControl.CtrlState)

        Try
            ' On the UI thread this handler does nothing beyond this check.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf OnReaderStateChanged), sender, state)
            End If

        Catch ex As Exception
            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex.ToString())
        End Try
    End Sub

    Private Sub OnReaderInformationChanged(device As M5eControl, info As ReaderInformation)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf OnReaderInformationChanged), device, info)

            End If

        Catch ex As Exception

            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex.ToString())
        End Try
    End Sub

    Private Sub OnTagsRead(sender As M5eControl, tags As List(Of RFIDTag))
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf OnTagsRead), sender, tags)
            Else

                ' Tags are only processed in Detection mode. Disconnected and any other mode
                ' ignore them.
                Select Case _runMode
                    Case RunModes.Disconnected

                    Case RunModes.Detection
                        Me.ProcessTags(tags)
                End Select

            End If

        Catch ex As Exception

            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex.ToString())
        End Try
    End Sub

#End Region

#Region " RunModes "

    Private Sub UpdateControlButtons()

        ' True for every run mode whose enum value is greater than Disconnected.
        Dim operating As Boolean = _runMode > RunModes.Disconnected

        ' The last argument is True only when the reader is connected and the printer is ready at
        ' the same time.
        EnableDisable(_coreClient, operating, False, IsReaderConnected And IsPrinterReady)

    End Sub

    Private Sub OnCoreConnectionChanged(sender As Object, success As Boolean)

        Try
            If Me.InvokeRequired Then

                Me.BeginInvoke(New CoreClientControl.ConnectionStatusChangedDelegate(AddressOf OnCoreConnectionChanged), sender, success)

            Else
                RefreshStatusDisplay()
            End If

        Catch ex As Exception
            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex)
        End Try

    End Sub

#End Region

    Private Sub OnTagObservationSent(sender As Object, orderNum As Integer)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New CoreClientControl.TagObservationSentDelegate(AddressOf OnTagObservationSent), sender, orderNum)
            Else
                RefreshStatusDisplay()
            End If
        Catch ex As Exception
            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex)
        End Try
    End Sub

    Private Sub OnTagObservationStored(sender As Object, orderNum As Integer)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New CoreClientControl.TagObservationStoredDelegate(AddressOf OnTagObservationStored), sender, orderNum)
            Else
                RefreshStatusDisplay()
            End If
        Catch ex As Exception
            Logger.Log(Renletro.Logger.LogLevel.Error, "Exception caught in {0}", ex)
        End Try
    End Sub

    Private Sub RefreshStatusDisplay()
        Dim Actively As Boolean = False
        Dim orderNumber As Integer = 0
        ' With no core client, the label shows "queuing" in red with no order number.
        If _coreClient IsNot Nothing Then
            Actively = _coreClient.ActivelyQueuing
            orderNumber = _coreClient.CurrentOrderNumber
        End If

        ' The order text is appended with no separator, e.g. "broadcasting Tag Observations...Last
        ' Observation Order #42".
        Dim status As String = String.Format("{0} Tag Observations...", If(Actively, "broadcasting", "queuing"))

        ' An order number of zero or less is left out of the label.
        If orderNumber > 0 Then
            status = status & String.Format("Last Observation Order #{0}", orderNumber)
        End If

        lblCoreStatus.Text = status
        lblCoreStatus.BackColor = If(Actively, Color.White, Color.Transparent)
        lblCoreStatus.ForeColor = If(Actively, Color.Green, Color.Red)
    End Sub

    Private Sub OnShiftChanged(manager As ShiftManager)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ShiftManager.OnShiftChangeDelegate(AddressOf OnShiftChanged), manager)
            Else
                ShowShiftInfo()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowShiftInfo()
        ' This needs _shiftManager to be set, because it is read without a null check.
        Dim shiftNumber As Integer = _shiftManager.CurrentShift
        lblCurrentShift.Text = String.Format("Shift {0} - {1}", shiftNumber.ToString(), _shiftManager.ShiftStart)
    End Sub

    Private Sub ProcessTags(tags As List(Of RFIDTag))
        Dim resultColor As Color = Color.Transparent
        Dim increment As Integer = 0
        ' Both labels are cleared before each pass. When the list is empty, they stay blank and
        ' the tab background becomes Transparent.
        lblValidateFullTagData.Text = Nothing
        lblValidateItemDescription.Text = Nothing

        ' More than one tag in the field shows red and leaves both counters unchanged.
        If tags.Count > 1 Then
            Dim tagCount As Integer = tags.Count
            lblValidateFullTagData.Text = String.Format("{0} tags in field", tagCount.ToString())
            resultColor = Color.Red
        ElseIf tags.Count = 1 Then
            Dim tag As RFIDTag = tags(0)
            ' An EPC is counted only the first time it is seen, so a label that stays in the field
            ' across repeated reads adds 1 once, while the display still refreshes on every read.
            If Not _pendingLabels.Contains(tag.EPC) Then
                _pendingLabels.Add(tag.EPC)
                increment = 1
            End If

            ' TryCast gives Nothing when the tag's EPC data is not an IAWCTag, and that case is
            ' counted as a failure.
            Dim calvenexTag As IAWCTag = TryCast(tag.EPCData, IAWCTag)
            If calvenexTag Is Nothing Then
                lblValidateFullTagData.Text = "Unrecognized tag"
                resultColor = Color.Red
                _failCount += increment
            Else
                lblValidateItemDescription.Text = calvenexTag.ItemDescription
                lblValidateFullTagData.Text = calvenexTag.ItemNumber
                ' The item numbers are compared as plain strings, e.g. "1234" matches only "1234"
                ' exactly.
                If calvenexTag.ItemNumber = _expectedItemNumber Then
                    _passCount += increment
                    resultColor = Color.Green
                Else
                    _failCount += increment
                    resultColor = Color.Red
                End If
            End If
        End If

        ' The counters are redrawn on every call, even when this read did not change them.
        lblValidatePassCount.Text = _passCount.ToString()
        lblValidateFailCount.Text = _failCount.ToString()
        tbpValidationScan.BackColor = resultColor
    End Sub

End Class
