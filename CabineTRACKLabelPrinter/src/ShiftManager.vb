Imports RenleTro.CabineTRACK.CALVENEX

''' <summary>
''' Knows the current shift from the three shift start times (times of day, shift 1 earliest) and
''' raises OnShiftChange when the clock passes into the next shift. Before shift 1 starts, shift 3
''' of the day before is still running.
''' </summary>
Public Class ShiftManager

    Public Delegate Sub OnShiftChangeDelegate(ByVal Manager As ShiftManager)

    Public Event OnShiftChange As OnShiftChangeDelegate

    Private ReadOnly _starts() As TimeSpan
    Private ReadOnly _clock As System.Threading.Timer
    Private _currentShift As Integer
    Private _shiftStart As DateTime

    Public Sub New(ByVal Shift1Start As TimeSpan, ByVal Shift2Start As TimeSpan, ByVal Shift3Start As TimeSpan)
        _starts = {Shift1Start, Shift2Start, Shift3Start}
        _clock = New System.Threading.Timer(Sub(state) OnClock(), Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        OnClock()
    End Sub

    Public Shared Function FromAppConfig(ByVal Config As AppConfig) As ShiftManager
        Return New ShiftManager(Config.Shift1StartTime, Config.Shift2StartTime, Config.Shift3StartTime)
    End Function

    ''' <summary>
    ''' 1, 2 or 3.
    ''' </summary>
    Public ReadOnly Property CurrentShift As Integer
        Get
            Return _currentShift
        End Get
    End Property

    ''' <summary>
    ''' When the current shift began; its date is the shift's date.
    ''' </summary>
    Public ReadOnly Property ShiftStart As DateTime
        Get
            Return _shiftStart
        End Get
    End Property

    ''' <summary>
    ''' Sets the shift running at Time, raising OnShiftChange when it is another shift than before.
    ''' </summary>
    Public Sub Update(ByVal Time As DateTime)
        Dim shift As Integer = _starts.Length
        Dim start As DateTime = Time.Date.AddDays(-1) + _starts(shift - 1)
        For i As Integer = _starts.Length - 1 To 0 Step -1
            If Time.TimeOfDay >= _starts(i) Then
                shift = i + 1
                start = Time.Date + _starts(i)
                Exit For
            End If
        Next

        Dim changed As Boolean = _shiftStart <> DateTime.MinValue AndAlso start <> _shiftStart
        _currentShift = shift
        _shiftStart = start
        If changed Then RaiseEvent OnShiftChange(Me)
    End Sub

    ''' <summary>
    ''' Sets the shift running now and looks again when the next shift is due to start.
    ''' </summary>
    Private Sub OnClock()
        Dim now As DateTime = DateTime.Now
        Update(now)
        Dim nextStart As DateTime = (From d In {now.Date, now.Date.AddDays(1)} From s In _starts
                                     Select t = d + s Where t > now).Min()
        _clock.Change(nextStart - now, System.Threading.Timeout.InfiniteTimeSpan)
    End Sub

End Class

''' <summary>
''' Makes the CALVENEX-96 tag of each label: filter value, manufacturer, plant and station from the
''' CALVENEX96_ settings, the item and process code of the run, the shift and its date, and a
''' serial number that counts up from 1 within each shift. The last serial number is kept in the
''' settings file, so a restart within the same shift goes on counting.
''' </summary>
Public Class TagManager

    Private ReadOnly _shiftManager As ShiftManager

    Public Property ItemNumber As String
    Public Property ProcessCode As Byte

    Public Sub New(ByVal ShiftManager As ShiftManager)
        _shiftManager = ShiftManager
        ItemNumber = App.Configuration.LastItemNumber
        ProcessCode = App.Configuration.CALVENEX96_ProcCode
    End Sub

    Public Shared Function FromShiftManager(ByVal ShiftManager As ShiftManager) As TagManager
        Return New TagManager(ShiftManager)
    End Function

    Public Function NextSerialNumber() As UShort
        Dim config As AppConfig = App.Configuration
        If config.LastShiftNum <> _shiftManager.CurrentShift OrElse config.LastStartShiftDateTime <> _shiftManager.ShiftStart Then
            config.LastShiftNum = _shiftManager.CurrentShift
            config.LastStartShiftDateTime = _shiftManager.ShiftStart
            config.LastSerialNumber = 0
        End If
        config.LastSerialNumber += 1US
        config.LastItemNumber = ItemNumber
        config.Write()
        Return config.LastSerialNumber
    End Function

    Public Function GetNextTag() As CALVENEX96
        Dim config As AppConfig = App.Configuration
        Return New CALVENEX96(CType(config.CALVENEX96_FilterValue, CALVENEX96.FilterValues), CType(ProcessCode, CALVENEX96.ProcessCodes),
                              ItemNumber, config.CALVENEX96_MfrCode, config.CALVENEX96_PlantCode, config.CALVENEX96_StationId,
                              _shiftManager.ShiftStart.Date, CByte(_shiftManager.CurrentShift), NextSerialNumber())
    End Function

End Class
