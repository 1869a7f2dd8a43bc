Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RenleTro.CabineTRACK.CWS.Comm
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Password Texts"
    ''' <summary>
    ''' UpdateReaderStatusLabel appends either the reader control's password or, when there is no
    ''' reader control, the configured one.
    ''' </summary>
    Private Const RFID_ADMIN_PASS_LBL As String = "Reader Password: "
    ''' <summary>
    ''' CheckPasswordEntry shows this on a hash mismatch, and the options dialog still opens
    ''' afterwards.
    ''' </summary>
    Private Const InvalidPasswordText As String = "The password is not valid. Master configuration stays disabled."
    Private Const InvalidPasswordTitle As String = "Invalid Password"

    ''' <summary>
    ''' The reader password the settings hold.
    ''' </summary>
    Private ReadOnly Property PASSWORD_PROTECTED_SETTING_PASSWORD As String
        Get
            ' Read from configuration on each access, so a value saved in the options dialog shows
            ' on the next read.
            Return App.Configuration.M5e_LP_Password
        End Get
    End Property
#End Region

#Region "Control States"
    Private ReadOnly Property IsReaderConnected As Boolean
        Get
            ' A Nothing reader control counts as disconnected, and AndAlso skips the IsReaderSet
            ' call in that case.
            Return _readerControl IsNot Nothing AndAlso _readerControl.IsReaderSet
        End Get
    End Property

    ''' <summary>
    ''' Validation scanning runs only in Detection: the start/stop button and the blinking tab
    ''' follow the run mode.
    ''' </summary>
    Private Sub SetControlStates()
        ' Detection shares its value (2) with ValidateReadTags, so either name matches here.
        Dim detecting As Boolean = (_runMode = RunModes.Detection)
        btnValidateTagsStartStop.Text = If(detecting, "Stop", "Start")
        ' The run number is locked while detecting, so the expected item number cannot change
        ' during a scan.
        txtValidateRunNumber.Enabled = Not detecting
        ' The timer's ticks drive UpdateTabColors. Turning it off stops the toggling but leaves
        ' whatever colour the last tick set.
        tmrUpdateScanningIcon.Enabled = detecting
        UpdateControlButtons()
    End Sub

    ''' <summary>
    ''' Printing needs a valid run and Ready; validation needs a valid run and the reader.
    ''' </summary>
    Private Sub EnableDisable(ByVal Sender As Object, ByVal Operating As Boolean, ByVal Busy As Boolean, ByVal Ready As Boolean)
        ' UpdateControlButtons always passes Busy as False, so from there idle equals Operating.
        Dim idle As Boolean = Operating AndAlso Not Busy
        ' Print start needs run mode Idle, so it is off while detecting or disconnected. The
        ' Nothing check covers the time before the validator exists.
        btnPrintStart.Enabled = idle AndAlso Ready AndAlso _runMode = RunModes.Idle AndAlso
            _runNumberValidator IsNot Nothing AndAlso _runNumberValidator.IsValid
        ' The run mode is not checked here, so the button stays enabled in Detection and can be
        ' used to stop the scan.
        btnValidateTagsStartStop.Enabled = idle AndAlso IsReaderConnected AndAlso
            _primaryValidator IsNot Nothing AndAlso _primaryValidator.IsValid
    End Sub

    ''' <summary>
    ''' After the reader connects or drops, validation starts over from Idle, or waits in
    ''' Disconnected.
    ''' </summary>
    Private Sub ResetReader()
        ' For example, when the reader drops, the mode becomes Disconnected (-1), so operating is
        ' False and both buttons are disabled.
        SetRunMode(If(IsReaderConnected, RunModes.Idle, RunModes.Disconnected))
    End Sub

    ''' <summary>
    ''' The IsValid argument is ignored because EnableDisable reads each validator's IsValid
    ''' directly.
    ''' </summary>
    Private Sub OnControlValidated(ByVal Validator As FormValidator, ByVal Ctrl As Control, ByVal IsValid As Boolean)
        UpdateControlButtons()
    End Sub

    Private Sub OnValidationFormControlValidated(ByVal Validator As FormValidator, ByVal Ctrl As Control, ByVal IsValid As Boolean)
        UpdateControlButtons()
    End Sub

    Private Sub OnValidateTagsStartStop(sender As Object, e As EventArgs) Handles btnValidateTagsStartStop.Click
        ' Detection goes back to Idle, and any other mode goes to Detection. EnableDisable keeps
        ' the button off while disconnected.
        SetRunMode(If(_runMode = RunModes.Detection, RunModes.Idle, RunModes.Detection))
    End Sub

    Private Sub OnExitClick(sender As Object, e As EventArgs) Handles mnuExit.Click
        Close()
    End Sub
#End Region

#Region "Validation Run Number"
    ''' <summary>
    ''' The run's item number becomes the item the validation scan expects; a run number that is
    ''' malformed or unknown clears it.
    ''' </summary>
    Protected Function ValidateValidationRunNumber(ByVal Ctrl As Control) As Boolean
        ' Clearing comes first, so a failed lookup leaves no stale expected item from an earlier
        ' run.
        _expectedItemNumber = Nothing
        lblValidateItemDescription.Text = Nothing

        Dim record As CWSRFIDRecord = Nothing
        Dim s As String = Trim(Ctrl.Text)
        ' OrElse skips the lookup for text that does not match the pattern.
        If Not Regex.IsMatch(s, Texts.RunNumberPattern) OrElse Not _coreClient.TryGetRunInfo(s, record, False, Nothing) Then
            Return False
        End If

        _expectedItemNumber = record.ItemNumber
        ' The label shows the item number until ProcessTags replaces it with the scanned tag's
        ' description.
        lblValidateItemDescription.Text = record.ItemNumber
        Return True
    End Function
#End Region

#Region "Message Panel"
    ''' <summary>
    ''' Hand and Stop share Error's value, Exclamation shares Warning's, and Asterisk shares
    ''' Information's. None returns Nothing, which clears the icon.
    ''' </summary>
    Private Function MapMessageIconToResult(ByVal Icon As MessageBoxIcon) As Image
        Select Case Icon
            Case MessageBoxIcon.Error
                Return SystemIcons.Error.ToBitmap()
            Case MessageBoxIcon.Warning
                Return SystemIcons.Warning.ToBitmap()
            Case MessageBoxIcon.Information
                Return SystemIcons.Information.ToBitmap()
            Case MessageBoxIcon.Question
                Return SystemIcons.Question.ToBitmap()
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function GetMessageAlignment(ByVal Options As MessageBoxOptions) As ContentAlignment
        ' Only the RightAlign bit is tested, so other flags such as RtlReading leave the text
        ' left-aligned.
        Return If((Options And MessageBoxOptions.RightAlign) <> 0, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft)
    End Function

    ''' <summary>
    ''' Shows the message panel's buttons that the MessageBoxButtons value names (Resume stands for
    ''' Retry) and selects the default one among them.
    ''' </summary>
    Private Sub ShowMessageButtons(ByVal Buttons As MessageBoxButtons, ByVal DefaultButton As MessageBoxDefaultButton)
        ' OKCancel shows OK and Cancel, and RetryCancel shows Resume and Cancel. Any other value,
        ' such as YesNo, shows no button.
        btnPrintStatusOK.Visible = (Buttons = MessageBoxButtons.OK OrElse Buttons = MessageBoxButtons.OKCancel)
        btnPrintStatusResume.Visible = (Buttons = MessageBoxButtons.RetryCancel)
        btnPrintStatusCancel.Visible = (Buttons = MessageBoxButtons.OKCancel OrElse Buttons = MessageBoxButtons.RetryCancel)

        Dim shown As List(Of Control) = New Control() {btnPrintStatusOK, btnPrintStatusResume, btnPrintStatusCancel}.Where(Function(b) b.Visible).ToList()
        ' Button1, Button2 and Button3 are 0, &H100 and &H200, so this gives 0, 1 or 2. For
        ' example, Button2 with RetryCancel gives index 1, which selects Cancel.
        Dim index As Integer = CInt(DefaultButton) \ &H100
        ' An index past the visible buttons selects nothing, for example Button3 with OKCancel.
        If index < shown.Count Then shown(index).Select()
    End Sub
#End Region

#Region "Database"
    ''' <summary>
    ''' Creates the run table named by SQLTableName in the configured database when it is missing.
    ''' </summary>
    Private Sub SetupDBTables(ByVal Owner As Form)
        ' QUOTENAME turns the parameter into one bracketed identifier for the dynamic EXEC. An
        ' existing table is left as it is, and its columns are not checked.
        Const CreateTable As String =
            "IF OBJECT_ID(@Table) IS NULL EXEC('CREATE TABLE ' + QUOTENAME(@Table) + ' (RunNumber nvarchar(20) PRIMARY KEY, " &
            "ItemNumber nvarchar(20), Quantity int, PanelWidthASCII nvarchar(20), PanelLengthASCII nvarchar(20), " &
            "ProcessCode int, WareHouse nvarchar(20), OrderNumberHigh int)')"
        Try
            Using connection As New SqlConnection(DatabaseSettings.GetConnectionString())
                connection.Open()
                Using command As New SqlCommand(CreateTable, connection)
                    ' AddWithValue sends the name as nvarchar, which is what OBJECT_ID and
                    ' QUOTENAME take.
                    command.Parameters.AddWithValue("@Table", App.Configuration.SQLTableName)
                    command.ExecuteNonQuery()
                End Using
            End Using
            ' This also shows when the table already existed, because the statement then does
            ' nothing.
            MessageBox.Show(Owner, "The database tables are set up.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As SqlException
            ' Only SqlException is caught, so other exception types reach the caller.
            MessageBox.Show(Owner, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
