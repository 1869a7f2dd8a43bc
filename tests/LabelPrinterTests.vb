Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CabineTRACK_Label_Printer
Imports RenleTro.CabineTRACK.CALVENEX
Imports Westwind.Utilities.Configuration
Imports Xunit

''' <summary>
''' The label printer window on a UI thread of its own, as the program opens it.
''' </summary>
Public Class Window
    ''' <summary>
    ''' Set on the UI thread and read from the test thread. The constructor polls until it has been
    ''' assigned and its handle exists.
    ''' </summary>
    Public Form As frmMain

    Public Sub New()
        ' Runs the form's message loop on a new thread. The thread is STA because Windows Forms
        ' requires it, and it is a background thread so it cannot keep the test process running.
        Dim uiThread As New Thread(Sub()
                                 Form = New frmMain()
                                 Application.Run(Form)
                             End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ' Invoke needs a created handle, so nothing is marshalled before this wait ends.
        WaitFor(Function() Form IsNot Nothing AndAlso Form.IsHandleCreated)
        ' Waits until the printer and reader labels are green and the core status shows
        ' broadcasting, meaning every connection is made. Each wait allows the default 10 seconds.
        WaitFor(Function() Ui(Function() Form.lblPrinterStatus.BackColor = Color.Green AndAlso
                                  Form.lblReaderStatus.BackColor = Color.Green AndAlso Form.lblCoreStatus.Text.StartsWith("broadcasting")))
    End Sub

    ''' <summary>
    ''' Runs Work on the UI thread through Control.Invoke and blocks until it returns. An exception
    ''' thrown there comes back to the caller, which is why print() unwraps it with
    ''' GetBaseException.
    ''' </summary>
    Public Function Ui(Of T)(ByVal Work As Func(Of T)) As T
        Return CType(Form.Invoke(Work), T)
    End Function

    Public Sub Ui(ByVal Work As Action)
        Form.Invoke(Work)
    End Sub

    ''' <summary>
    ''' Reads a private instance field of frmMain by reflection. The name must match a field
    ''' exactly.
    ''' </summary>
    Public Function Field(Of T)(ByVal Name As String) As T
        Return CType(GetType(frmMain).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), T)
    End Function

    ''' <summary>
    ''' Types the text into the box on the tab and leaves it, as the operator does.
    ''' </summary>
    Public Sub Enter(ByVal Tab As Integer, ByVal Box As TextBox, ByVal Text As String)
        ' Selects the tab first so the box is on the shown page. ValidateChildren then raises the
        ' Validating events that the lookups react to.
        Ui(Sub()
               Form.XtraTabControl1.SelectedTabPageIndex = Tab
               Box.Text = Text
               Form.ValidateChildren()
           End Sub)
    End Sub

    ''' <summary>
    ''' The open dialog of type T, once it is shown.
    ''' </summary>
    Public Function Dialog(Of T As Form)() As T
        ' Polls on the UI thread for a visible form of type T. Dialogs are opened through
        ' BeginInvoke, so their modal loop still serves these Invoke calls.
        Dim found As T = Nothing
        WaitFor(Function() Ui(Function()
                                  found = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                  Return found IsNot Nothing AndAlso found.Visible
                              End Function))
        Return found
    End Function

    ''' <summary>
    ''' Checks Condition first and only then the deadline, so a condition that turns true just as
    ''' time runs out still passes. The loop sleeps 50 ms between checks.
    ''' </summary>
    Public Shared Sub WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 10)
        Dim until As DateTime = DateTime.Now.AddSeconds(Seconds)
        Do Until Condition()
            If DateTime.Now > until Then Throw New TimeoutException("condition not met")
            Thread.Sleep(50)
        Loop
    End Sub
End Class

''' <summary>
''' Starts the core server and printer stand-ins, points the settings at them and at a reader field
''' file, and opens the window once for all the label printer tests.
''' </summary>
Public Class StationFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "label-printer-tests")
    ''' <summary>
    ''' Filled from the printer process's output thread, so every read or write of it locks the
    ''' list.
    ''' </summary>
    Public ReadOnly PrinterOutput As New List(Of String)
    ''' <summary>
    ''' Not ReadOnly, because the observation test kills the core server and stores the restarted
    ''' process here so Dispose kills that one.
    ''' </summary>
    Public Core As Process
    Public ReadOnly Printer As Process
    Public ReadOnly Station As Window

    ''' <summary>
    ''' The station's settings and key files as the tests found them (Nothing where there was none), put
    ''' back when they end.
    ''' </summary>
    Private ReadOnly Settings() As String = {"LabelPrinter.config", "LabelPrinter.key"}.Select(Function(f) Path.Combine(DatabaseSettings.GetDataFolderPath(), f)).ToArray()
    Private ReadOnly KeptSettings()() As Byte = Settings.Select(Function(f) If(File.Exists(f), File.ReadAllBytes(f), Nothing)).ToArray()

    Public Sub New()
        ' If any step fails, the settings are put back before the exception is rethrown. A
        ' constructor that throws leaves no fixture for Dispose to run on.
        Try
            Directory.CreateDirectory(Folder)
            ' An empty field file means no tags are in the reader's field.
            File.WriteAllText(FieldFile, "")
            Core = StartCore()
            Printer = StartStandIn("ZebraPrinterStandIn.exe", "9100")
            AddHandler Printer.OutputDataReceived, Sub(s, e)
                                                       SyncLock PrinterOutput
                                                           PrinterOutput.Add(e.Data)
                                                       End SyncLock
                                                   End Sub
            ' Starts the asynchronous line reads. The handler above must already be attached so no
            ' line is missed.
            Printer.BeginOutputReadLine()
            ' Points the printer at the local host and the reader at the field file, and sets
            ' plant and station codes to 0. Write saves all this before the window starts and
            ' reads it.
            With App.Configuration
                .PrinterIPAddress = "127.0.0.1"
                .M5eReaderUri = "tmr://" & FieldFile
                .M5e_LP_Password = ""
                .CALVENEX96_PlantCode = 0
                .CALVENEX96_StationId = 0
                .Write()
            End With
            ' Opened last, once both processes are running and the settings are written, because
            ' the Window constructor waits for every connection.
            Station = New Window()
        Catch
            PutSettingsBack()
            Throw
        End Try
    End Sub

    Public ReadOnly Property FieldFile As String
        Get
            Return Path.Combine(Folder, "field.txt")
        End Get
    End Property

    Public Function StartCore() As Process
        ' The core server gets its URL, the runs file, and the quoted path where it stores
        ' observations. The observation test reads that file.
        Return StartStandIn("CoreServerStandIn.exe", "http://127.0.0.1:18531/core/ runs.csv """ & Path.Combine(Folder, "observations.xml") & """")
    End Function

    Private Shared Function StartStandIn(ByVal Exe As String, ByVal Arguments As String) As Process
        ' Runs the executable from the test output folder under mono, with its output redirected
        ' so the printer's lines can be read.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Exe) & """ " & Arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Dim started As Process = Process.Start(info)
        ' A fixed 1.5-second pause gives the process time to start listening before anything
        ' connects.
        Thread.Sleep(1500)
        Return started
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Closes the window on its UI thread, then kills whichever processes are still
            ' running. The Finally restores the settings even if closing fails.
            Station.Ui(Sub() Station.Form.Close())
            For Each standIn As Process In {Core, Printer}
                If Not standIn.HasExited Then standIn.Kill()
            Next
        Finally
            PutSettingsBack()
        End Try
    End Sub

    Private Sub PutSettingsBack()
        For i As Integer = 0 To Settings.Length - 1
            ' A file that did not exist before the tests is deleted. Any other file gets its kept
            ' bytes back.
            If KeptSettings(i) Is Nothing Then File.Delete(Settings(i)) Else File.WriteAllBytes(Settings(i), KeptSettings(i))
        Next
    End Sub
End Class

Public Class LabelPrinterTests
    Implements IClassFixture(Of StationFixture)

    Private ReadOnly station As StationFixture
    Private ReadOnly w As Window

    ''' <summary>
    ''' xUnit shares one fixture across the class but builds this class anew for each test, so every
    ''' test starts with an empty field.
    ''' </summary>
    Public Sub New(ByVal Fixture As StationFixture)
        station = Fixture
        w = Fixture.Station
        File.WriteAllText(station.FieldFile, "")
    End Sub

    ''' <summary>
    ''' Runs the check against the shared form on its UI thread.
    ''' </summary>
    Private Function Run(ByVal Condition As Func(Of frmMain, Boolean)) As Boolean
        Return w.Ui(Function() Condition(w.Form))
    End Function

    Private Sub ShowTags(ByVal ParamArray Lines() As String)
        ' Replaces the field file's contents. The reader sees exactly these lines as the tags in
        ' its field.
        File.WriteAllLines(station.FieldFile, Lines)
    End Sub

    ''' <summary>
    ''' The label of run 100236: Finished.X12345678901.Finished.12.5.3.2012-02-29.2.100.
    ''' </summary>
    Private Const Label As String = "3001 4816FEE0E1AA0C28D83C8064"

    ''' <summary>
    ''' Runs the work with a site's plant and station codes in the settings (the defaults are 0).
    ''' </summary>
    Private Shared Sub WithSiteCodes(ByVal Work As Action)
        ' These values change in memory only. The Finally resets them to 0 and writes, so the
        ' saved settings always keep the defaults.
        App.Configuration.CALVENEX96_PlantCode = 5
        App.Configuration.CALVENEX96_StationId = 3
        Try
            Work()
        Finally
            App.Configuration.CALVENEX96_PlantCode = 0
            App.Configuration.CALVENEX96_StationId = 0
            App.Configuration.Write()
        End Try
    End Sub

#Region "Start"
    <Fact>
    Public Sub WindowOpensWithVersionShiftAndItsConnectionsToTheStandIns()
        Assert.Equal("Version " & GetType(frmMain).Assembly.GetName().Version.ToString(), w.Ui(Function() w.Form.lblVersion.Text))
        Assert.StartsWith("Reader Password: ", w.Ui(Function() w.Form.lblReaderStatus.Text))
        Assert.StartsWith("broadcasting Tag Observations...", w.Ui(Function() w.Form.lblCoreStatus.Text))
        ' White text on the printer label.
        Assert.True(Run(Function(f) f.lblPrinterStatus.ForeColor = Color.White))
        ' The shift label names shift 1, 2 or 3.
        Assert.Matches("^Shift [123] - ", w.Ui(Function() w.Form.lblCurrentShift.Text))
    End Sub

    ''' <summary>
    ''' All it does is read App.Configuration. Run in a fresh AppDomain, where that has not been
    ''' read yet, it makes the program's start-up load of the settings file happen again.
    ''' </summary>
    Private Shared Sub LoadConfiguration()
        Dim loaded As AppConfig = App.Configuration
    End Sub

    <Fact>
    Public Sub SettingsFileIsCreatedOnFirstStart_AnUnreadableOneIsKeptAsBak()
        ' The settings file path comes from the configuration provider.
        Dim settings As String = CType(App.Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
        Dim key As String = Path.Combine(Path.GetDirectoryName(settings), "LabelPrinter.key")
        Dim kept As String = File.ReadAllText(settings)
        Dim keptKey As String = File.ReadAllText(key)
        ' Pulls the stored SQLUser value out of the settings file with a regular expression.
        Dim storedUser As Func(Of String) = Function() System.Text.RegularExpressions.Regex.Match(File.ReadAllText(settings), "key=""SQLUser"" value=""([^""]+)""").Groups(1).Value
        Try
            ' Two starts: one with no settings file, and one where LastShiftNum cannot be read as
            ' a number. Both leave a file with the default printer address.
            For Each content As String In {Nothing, "<configuration><AppConfig><add key=""LastShiftNum"" value=""not a number"" /></AppConfig></configuration>"}
                If content Is Nothing Then File.Delete(settings) Else File.WriteAllText(settings, content)
                Dim start As AppDomain = AppDomain.CreateDomain("start", Nothing, AppDomain.CurrentDomain.SetupInformation)
                start.DoCallBack(AddressOf LoadConfiguration)
                AppDomain.Unload(start)
                Assert.Contains("<add key=""PrinterIPAddress"" value=""172.16.0.5"" />", File.ReadAllText(settings))
            Next
            ' The unreadable file is kept as AppConfig_*.bak. The backups are deleted afterwards
            ' so they do not pile up.
            Dim backups() As String = Directory.GetFiles(Path.GetDirectoryName(settings), "AppConfig_*.bak")
            Assert.Contains(backups, Function(b) File.ReadAllText(b).Contains("not a number"))
            Array.ForEach(backups, AddressOf File.Delete)

            ' Another installation makes a key of its own, so the same user is stored differently; no
            ' database password ships.
            Dim user As String = storedUser()
            ' Deleting both the key and the settings makes the next start behave like a new
            ' installation.
            File.Delete(key)
            File.Delete(settings)
            Dim other As AppDomain = AppDomain.CreateDomain("other", Nothing, AppDomain.CurrentDomain.SetupInformation)
            other.DoCallBack(AddressOf LoadConfiguration)
            AppDomain.Unload(other)
            Assert.NotEqual(user, storedUser())
            Assert.Equal("", New AppConfig().SQLPassword)
        Finally
            ' Puts the settings and key back even if an assert failed.
            File.WriteAllText(settings, kept)
            File.WriteAllText(key, keptKey)
        End Try
    End Sub
#End Region

#Region "Shifts and tags"
    ''' <summary>
    ''' Shifts start at 00:05, 05:35 and 16:05. At 00:04 no shift has started that day, so the shift
    ''' is the previous day's shift 3 from 16:05. At 23:59 it is shift 3 of the same day.
    ''' </summary>
    <Theory>
    <InlineData("2026-12-15 00:04", 3, "2026-12-14 16:05")>
    <InlineData("2026-12-15 00:05", 1, "2026-12-15 00:05")>
    <InlineData("2026-12-15 05:35", 2, "2026-12-15 05:35")>
    <InlineData("2026-12-15 23:59", 3, "2026-12-15 16:05")>
    Public Sub ShiftIsTheLastOneStarted_BeforeShift1ItIsYesterdaysShift3(ByVal Time As String, ByVal Shift As Integer, ByVal Start As String)
        Dim shifts As New ShiftManager(New TimeSpan(0, 5, 0), New TimeSpan(5, 35, 0), New TimeSpan(16, 5, 0))
        shifts.Update(Date.Parse(Time))
        Assert.Equal(Shift, shifts.CurrentShift)
        Assert.Equal(Date.Parse(Start), shifts.ShiftStart)
    End Sub

    <Fact>
    Public Sub ShiftChangeIsRaisedOnlyWhenTheShiftChanges()
        Dim shifts As New ShiftManager(New TimeSpan(0, 5, 0), New TimeSpan(5, 35, 0), New TimeSpan(16, 5, 0))
        Dim changes As Integer = 0
        ' Reaching shift 2 happens before the handler is attached and is not counted. 16:00 is
        ' still shift 2, and 16:05 starts shift 3.
        shifts.Update(#12/15/2026 6:00:00 AM#)
        AddHandler shifts.OnShiftChange, Sub(m) changes += 1
        shifts.Update(#12/15/2026 4:00:00 PM#)
        Assert.Equal(0, changes)
        shifts.Update(#12/15/2026 4:05:00 PM#)
        Assert.Equal(1, changes)
    End Sub

    <Fact>
    Public Sub SerialNumbersCountUpWithinAShift_RestartAt1InTheNext_AndAreKept()
        Dim shifts As New ShiftManager(New TimeSpan(0, 5, 0), New TimeSpan(5, 35, 0), New TimeSpan(16, 5, 0))
        ' Serial numbers are stored in App.Configuration, so the first one can continue from
        ' earlier runs. The test checks that the next is one more, not an exact value.
        Dim tags As New TagManager(shifts) With {.ItemNumber = "W1234567"}
        shifts.Update(#12/15/2026 6:00:00 AM#)
        Dim first As UShort = tags.NextSerialNumber()
        Assert.Equal(first + 1, tags.NextSerialNumber())
        shifts.Update(#12/15/2026 4:05:00 PM#)
        ' Shift 3 starts at 16:05, so the serial number restarts at 1.
        Assert.Equal(1, tags.NextSerialNumber())
        Assert.Equal({3, 1}, {App.Configuration.LastShiftNum, App.Configuration.LastSerialNumber})
        Assert.Equal("W1234567", App.Configuration.LastItemNumber)
    End Sub

    <Fact>
    Public Sub LabelTag_IsMadeFromTheSettingsTheRunAndTheShift_TheDefaultPlantCodeIsRefused()
        ' Uses the shift times from the settings, where the plant code is still 0.
        Dim shifts As ShiftManager = ShiftManager.FromAppConfig(App.Configuration)
        Dim tags As New TagManager(shifts) With {.ItemNumber = "X12345678901", .ProcessCode = 2}
        ' GetNextTag throws with PlantCode named in its message because of the default plant code
        ' 0.
        Dim refused = Assert.Throws(Of RenleTro.RFID.EPCglobal.TDS.EPCFieldInvalidException)(Function() tags.GetNextTag())
        Assert.Contains("PlantCode", refused.Message)
        WithSiteCodes(Sub()
                          Dim tag As CALVENEX96 = tags.GetNextTag()
                          ' The expected text uses the shift's start date, its number, and the
                          ' serial just stored in LastSerialNumber, so GetNextTag advances and
                          ' saves the serial.
                          Assert.Equal(String.Format("Finished.X12345678901.Finished.2.5.3.{0:yyyy-MM-dd}.{1}.{2}", shifts.ShiftStart, shifts.CurrentShift,
                                                     App.Configuration.LastSerialNumber), tag.GetDisplayString())
                          Assert.True(tag.IsValid())
                      End Sub)
    End Sub
#End Region

#Region "Jobs from the window"
    <Fact>
    Public Sub RunLookUp_FillsTheRunsFields_BlankMalformedOrUnknownIsRefused()
        ' Surrounding spaces still find run 100234 and fill its item, quantity, panel size and
        ' process code.
        w.Enter(0, w.Form.txtPrintRunNumber, " 100234 ")
        Assert.Equal({"W1234567", "12", "23 1/2 x 30 1/4", "2 - Finished"},
                     w.Ui(Function() {w.Form.lblPrintItemNumber.Text, w.Form.txtPrintQty.Text, w.Form.lblPrintPanelSize.Text, w.Form.lblPrintProcessCode.Text}))
        Assert.True(Run(Function(f) f.btnPrintStart.Enabled))
        ' Blank, non-numeric and unknown runs each clear the labels and disable Start.
        For Each refused As String In {"", "100x34", "999999"}
            w.Enter(0, w.Form.txtPrintRunNumber, refused)
            Assert.True(Run(Function(f) f.lblPrintItemNumber.Text = "" AndAlso f.lblPrintPanelSize.Text = "" AndAlso Not f.btnPrintStart.Enabled))
        Next
    End Sub

    <Fact>
    Public Sub PrintRun_StopsAtTheFirstLabel_OnTheDefaultPlantCodeOrOnTheHiddenTextItReplaces()
        ' Each attempt opens a window of its own, so the shared window's state is untouched. The
        ' failure comes back through Ui's Invoke.
        Dim print As Func(Of Exception) = Function()
                                              Dim other As New Window()
                                              other.Enter(0, other.Form.txtPrintRunNumber, "100236")
                                              Dim failure As Exception = Record.Exception(Sub() other.Ui(Sub() other.Form.btnPrintStart.PerformClick()))
                                              other.Ui(Sub() other.Form.Close())
                                              Return failure.GetBaseException()
                                          End Function
        Assert.Contains("PlantCode", Assert.IsType(Of RenleTro.RFID.EPCglobal.TDS.EPCFieldInvalidException)(print()).Message)
        ' With site codes the tag is made; the text PrintLabel removes from its hex is hidden (""),
        ' which String.Replace refuses.
        WithSiteCodes(Sub() Assert.IsType(Of ArgumentException)(print()))
        ' Waits, then checks the printer process wrote no label line for either attempt.
        Thread.Sleep(500)
        SyncLock station.PrinterOutput
            Assert.DoesNotContain(station.PrinterOutput, Function(line) line IsNot Nothing AndAlso line.StartsWith("Label"))
        End SyncLock
    End Sub

    <Fact>
    Public Sub ValidationScan_PassesTheRunsLabel_OtherOrUnrecognisedTagsFail_EachTagCountsOnce_SeveralShowRed()
        ' Tab 1 is validation. The run lookup fills the item description.
        w.Enter(1, w.Form.txtValidateRunNumber, "100236")
        Assert.Equal("X12345678901", w.Ui(Function() w.Form.lblValidateItemDescription.Text))
        w.Ui(Sub() w.Form.btnValidateTagsStartStop.PerformClick())
        Assert.Equal("Stop", w.Ui(Function() w.Form.btnValidateTagsStartStop.Text))
        Dim counts As Func(Of Integer()) = Function() w.Ui(Function() {CInt(w.Form.lblValidatePassCount.Text), CInt(w.Form.lblValidateFailCount.Text)})
        Dim before() As Integer = counts()

        ' The reader picks up the field file on its own schedule, so each step waits for the
        ' window to change.
        ShowTags(Label)
        Window.WaitFor(Function() Run(Function(f) f.lblValidateItemDescription.Text = "Finished.X12345678901.Finished"))
        Assert.True(Run(Function(f) f.tbpValidationScan.BackColor = Color.Green AndAlso f.lblValidateFullTagData.Text = "X12345678901"))
        ShowTags("3000 38B7F70729290749296EFFFF")
        Window.WaitFor(Function() Run(Function(f) f.lblValidateItemDescription.Text = "Stained.P98765432101.Stained"))
        Assert.True(Run(Function(f) f.tbpValidationScan.BackColor = Color.Red))
        ShowTags(Label, "3100 111111111111111111111111")
        Window.WaitFor(Function() Run(Function(f) f.lblValidateFullTagData.Text = "2 tags in field" AndAlso f.tbpValidationScan.BackColor = Color.Red))
        ShowTags("3100 111111111111111111111111")
        Window.WaitFor(Function() Run(Function(f) f.lblValidateFullTagData.Text = "Unrecognized tag"))
        ShowTags(Label)
        Window.WaitFor(Function() Run(Function(f) f.tbpValidationScan.BackColor = Color.Green))
        ' The run's label is shown twice yet adds one pass. The two added fails come from the
        ' other readings.
        Assert.Equal({before(0) + 1, before(1) + 2}, counts())

        w.Ui(Sub() w.Form.btnValidateTagsStartStop.PerformClick())
        Assert.Equal("Start", w.Ui(Function() w.Form.btnValidateTagsStartStop.Text))
    End Sub

    <Fact>
    Public Sub Options_CancelSkipsThem_WrongPasswordOpensThemWithoutMaster_RightOneAppliesTheChanges()
        ' Stores the hash of "master" and writes it, so the prompt checks against that password.
        App.Configuration.ConfigurationPassword = Security.EncryptStringSHA256("master")
        App.Configuration.Write()
        ' Kept so the printer voltage can be checked after OK.
        Dim reader As RenleTro.RFID.ThingMagic.M5eControl = w.Field(Of RenleTro.RFID.ThingMagic.M5eControl)("_readerControl")

        ' Clicking Options opens a modal prompt, which would block Invoke. BeginInvoke returns at
        ' once, so the test can then find and drive the dialog.
        w.Form.BeginInvoke(New Action(AddressOf w.Form.mnuOptions.PerformClick))
        w.Ui(Sub() w.Dialog(Of frmEnterPassword)().btnCancel.PerformClick())
        Thread.Sleep(500)
        Assert.Empty(w.Ui(Function() Application.OpenForms.OfType(Of frmOptions)().ToList()))

        w.Form.BeginInvoke(New Action(AddressOf w.Form.mnuOptions.PerformClick))
        Dim prompt As frmEnterPassword = w.Dialog(Of frmEnterPassword)()
        w.Ui(Sub()
                 prompt.txtPassword.Text = "wrong"
                 prompt.btnOK.PerformClick()
             End Sub)
        ' A wrong password opens one more form while the prompt hides. That newest form is closed,
        ' and then Options opens with its settings disabled.
        Window.WaitFor(Function() w.Ui(Function() Application.OpenForms.Count > 1 AndAlso Not prompt.Visible))
        w.Ui(Sub() Application.OpenForms.Cast(Of Form)().Last().Close())
        Dim options As frmOptions = w.Dialog(Of frmOptions)()
        Assert.False(w.Ui(Function() options.pgSettings.Enabled))
        w.Ui(Sub() options.btnCancel.PerformClick())

        ' Kept so shift 1's start can be put back at the end.
        Dim shift1 As TimeSpan = App.Configuration.Shift1StartTime
        w.Form.BeginInvoke(New Action(AddressOf w.Form.mnuOptions.PerformClick))
        prompt = w.Dialog(Of frmEnterPassword)()
        w.Ui(Sub()
                 prompt.txtPassword.Text = "master"
                 prompt.btnOK.PerformClick()
             End Sub)
        options = w.Dialog(Of frmOptions)()
        Assert.True(w.Ui(Function() options.pgSettings.Enabled))
        Dim shiftLabel As String = w.Ui(Function() w.Form.lblCurrentShift.Text)
        ' The settings are edited while Options is open, and its OK applies them. Shift 1 starts a
        ' minute ago and the others one and two minutes later, so the current shift changes and
        ' the label must too.
        With App.Configuration
            .PrinterIPAddress = "localhost"
            .Shift1StartTime = DateTime.Now.TimeOfDay.Subtract(TimeSpan.FromMinutes(1))
            .Shift2StartTime = .Shift1StartTime.Add(TimeSpan.FromMinutes(1))
            .Shift3StartTime = .Shift1StartTime.Add(TimeSpan.FromMinutes(2))
            .M5e_LP_Password = "A5A5"
            .PrintVolts += 1.5
        End With
        w.Ui(Sub() options.btnOK.PerformClick())
        ' The new reader password is shown, and the printer connects again at localhost.
        Window.WaitFor(Function() Run(Function(f) f.lblReaderStatus.Text = "Reader Password: A5A5" AndAlso f.lblReaderStatus.BackColor = Color.Green))
        Window.WaitFor(Function() Run(Function(f) f.lblPrinterStatus.BackColor = Color.Green))
        Assert.NotEqual(shiftLabel, w.Ui(Function() w.Form.lblCurrentShift.Text))
        Assert.Equal(App.Configuration.PrintVolts, reader.PrinterVoltage)

        ' Shifts 2 and 3 are put back at fixed offsets of 5:30 and 16:00 from the kept shift 1
        ' start. The voltage goes back down by the same 1.5.
        With App.Configuration
            .PrinterIPAddress = "127.0.0.1"
            .Shift1StartTime = shift1
            .Shift2StartTime = shift1.Add(New TimeSpan(5, 30, 0))
            .Shift3StartTime = shift1.Add(New TimeSpan(16, 0, 0))
            .M5e_LP_Password = ""
            .PrintVolts -= 1.5
            .Write()
        End With
    End Sub

    <Fact>
    Public Sub HmacRipemd160_GivesRfc2286sValue()
        ' The expected value is the Base64 form of the HMAC-RIPEMD160 result for this message and
        ' key.
        Assert.Equal("3abAITpIWp4k9HQgZKfwM7Q8QGk=", Security.EncryptStringHMACRIPEMD160("what do ya want for nothing?", "Jefe"))
    End Sub

    <Fact>
    Public Sub ScanningTimerBlinksTheSelectedTab_ChangingTabsClearsIt()
        ' While the timer runs, the selected tab's header switches between red and no color.
        ' Changing tabs stops the timer and clears the color.
        w.Ui(Sub() w.Form.XtraTabControl1.SelectedTabPageIndex = 0)
        w.Ui(Sub() w.Form.tmrUpdateScanningIcon.Enabled = True)
        Window.WaitFor(Function() Run(Function(f) f.tbpPrintLabels.Appearance.Header.BackColor = Color.Red))
        Window.WaitFor(Function() Run(Function(f) f.tbpPrintLabels.Appearance.Header.BackColor.IsEmpty))
        Window.WaitFor(Function() Run(Function(f) f.tbpPrintLabels.Appearance.Header.BackColor = Color.Red))
        w.Ui(Sub() w.Form.XtraTabControl1.SelectedTabPageIndex = 1)
        w.Ui(Sub() w.Form.XtraTabControl1.SelectedTabPageIndex = 0)
        Assert.True(Run(Function(f) Not f.tmrUpdateScanningIcon.Enabled AndAlso f.tbpPrintLabels.Appearance.Header.BackColor.IsEmpty))
    End Sub

    <Fact>
    Public Sub ShiftChange_UpdatesTheShiftLabel()
        ' Takes the window's own ShiftManager by reflection. Moving it 30 hours ahead raises a
        ' shift change that the window shows as "Shift N - start".
        Dim shifts As ShiftManager = w.Field(Of ShiftManager)("_shiftManager")
        Dim later As DateTime = shifts.ShiftStart.AddHours(30)
        shifts.Update(later)
        Window.WaitFor(Function() w.Ui(Function() w.Form.lblCurrentShift.Text = String.Format("Shift {0} - {1}", shifts.CurrentShift, shifts.ShiftStart)))
        ' Brings the shift back to now for the tests that follow.
        shifts.Update(DateTime.Now)
    End Sub

    <Fact>
    Public Sub TagObservation_ReachesTheCoreServer_StatusShowsItsOrderNumber_QueuingWhileTheServerIsDown()
        ' The entered run number is carried in the observation, as the stored RunNumber shows.
        w.Enter(0, w.Form.txtPrintRunNumber, "100240")
        ' RecordTagObservation is private, so it is called by reflection on the UI thread.
        Dim record As MethodInfo = GetType(frmMain).GetMethod("RecordTagObservation", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim tag As CALVENEX96 = CALVENEX96.TryConvertTagHexToCALVENEX96(Label)
        w.Ui(Sub() record.Invoke(w.Form, {tag}))
        Window.WaitFor(Function() w.Ui(Function() w.Form.lblCoreStatus.Text.Contains("Last Observation Order #")))
        ' The core server process writes what it accepts to observations.xml. The tag is stored by
        ' its raw URI.
        Dim stored As String = File.ReadAllText(Path.Combine(station.Folder, "observations.xml"))
        Assert.Contains("<RunNumber>100240</RunNumber>", stored)
        Assert.Contains("<TagURI>urn:epc:raw:96.x4816FEE0E1AA0C28D83C8064</TagURI>", stored)

        ' With the server gone, the status turns to red queuing. The restarted process replaces
        ' station.Core so the fixture's Dispose kills it.
        station.Core.Kill()
        Window.WaitFor(Function() Run(Function(f) f.lblCoreStatus.Text.StartsWith("queuing") AndAlso f.lblCoreStatus.ForeColor = Color.Red))
        station.Core = station.StartCore()
        Window.WaitFor(Function() Run(Function(f) f.lblCoreStatus.Text.StartsWith("broadcasting")))
    End Sub

    <Fact>
    Public Sub MenuButtonShowsTheMenu_ExitClosesTheWindowAndStopsItsThreads()
        ' A window of its own, because Exit closes it.
        Dim other As New Window()
        other.Ui(Sub() other.Form.btnMenu.PerformClick())
        Assert.True(other.Ui(Function() other.Form.cmsMenu.Visible))
        ' Taken before Exit, because the form and its fields are disposed afterwards.
        Dim printer As PrinterControl = other.Field(Of PrinterControl)("_printer")
        other.Ui(Sub() other.Form.mnuExit.PerformClick())
        ' IsDisposed is read without Ui, since Invoke needs a live handle.
        Window.WaitFor(Function() other.Form.IsDisposed)
        Assert.False(printer.IsConnected)
        Assert.False(other.Field(Of RenleTro.RFID.ThingMagic.M5eControl)("_readerControl").IsReaderSet)
    End Sub
#End Region

End Class
