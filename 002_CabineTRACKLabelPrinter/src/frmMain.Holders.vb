Imports DevExpress.XtraEditors
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CWS.Comm
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Windows.Forms

' The one-call helpers that frmMain.2.vb calls: each makes a single call, Invoke on its first
' argument, InvokeStatic of a shared member or constructor.
Partial Public Class frmMain

#Region "Controls of the window"
    Private NotInheritable Class SingletonHolder134
        Public Shared Function Invoke(ByVal Form As frmMain) As TextBox
            Return Form.txtPrintQty
        End Function
    End Class

    Private NotInheritable Class SingletonHolder1022
        Public Shared Function Invoke(ByVal Form As frmMain) As TextBox
            Return Form.txtPrintRunNumber
        End Function
    End Class

    Private NotInheritable Class ServiceHolder11
        Public Shared Function Invoke(ByVal Form As frmMain) As SimpleButton
            Return Form.btnPrintStart
        End Function
    End Class

    Private NotInheritable Class Holder088
        Public Shared Function Invoke(ByVal Form As frmMain) As SimpleButton
            Return Form.btnPrintPause
        End Function
    End Class

    Private NotInheritable Class SingletonHolder1202
        Public Shared Function Invoke(ByVal Form As frmMain) As SimpleButton
            Return Form.btnPrintCancel
        End Function
    End Class

    Private NotInheritable Class ServiceHolder37
        Public Shared Function Invoke(ByVal Form As frmMain) As Panel
            Return Form.Panel2
        End Function
    End Class

    Private NotInheritable Class SingletonHolder0052
        Public Shared Function Invoke(ByVal Form As frmMain) As ProgressBarControl
            Return Form.ProgressBarControl1
        End Function
    End Class

    Private NotInheritable Class SentinelGadget
        Public Shared Function Invoke(ByVal Form As frmMain) As Label
            Return Form.lblPrintingLabels
        End Function
    End Class

    Private NotInheritable Class Holder083
        Public Shared Function Invoke(ByVal Form As frmMain) As Label
            Return Form.lblPrinterStatus
        End Function
    End Class

    Private NotInheritable Class StatusControlHolder
        Public Shared Function Invoke(ByVal Form As frmMain) As Label
            Return Form.lblPrintStatus
        End Function
    End Class

    Private NotInheritable Class ServiceHolder91
        Public Shared Function Invoke(ByVal Form As frmMain) As Label
            Return Form.lblIcon
        End Function
    End Class

    Private NotInheritable Class MessagePanelHolder
        Public Shared Function Invoke(ByVal Form As frmMain) As Panel
            Return Form.pnlPrintStatusNotification
        End Function
    End Class

    Private NotInheritable Class Holder066
        Public Shared Sub InvokeStatic(ByVal Form As frmMain)
            Form.LoadPanel()
        End Sub
    End Class
#End Region

#Region "Control members"
    Private NotInheritable Class SingletonHolder90
        Public Shared Sub Invoke(ByVal Ctrl As Control, ByVal Value As Boolean)
            Ctrl.Enabled = Value
        End Sub
    End Class

    Private NotInheritable Class SingletonHolder132
        Public Shared Sub Invoke(ByVal Ctrl As Panel, ByVal Value As Boolean)
            Ctrl.Visible = Value
        End Sub
    End Class

    Private NotInheritable Class SentinelRowan
        Public Shared Sub Invoke(ByVal Ctrl As Panel)
            Ctrl.BringToFront()
        End Sub
    End Class

    Private NotInheritable Class SingletonHolder1422
        Public Shared Sub Invoke(ByVal Ctrl As SimpleButton, ByVal Value As String)
            Ctrl.Text = Value
        End Sub
    End Class

    Private NotInheritable Class HavenHolder
        Public Shared Sub Invoke(ByVal Ctrl As Label, ByVal Value As String)
            Ctrl.Text = Value
        End Sub
    End Class

    Private NotInheritable Class ClearValueHolder
        Public Shared Sub Invoke(ByVal Ctrl As TextBox, ByVal Value As String)
            Ctrl.Text = Value
        End Sub
    End Class

    Private NotInheritable Class SingletonHolder1112
        Public Shared Function Invoke(ByVal Ctrl As TextBox) As String
            Return Ctrl.Text
        End Function
    End Class

    Private NotInheritable Class SingletonHolder79
        Public Shared Function Invoke(ByVal Ctrl As TextBox) As Boolean
            Return Ctrl.Focus()
        End Function
    End Class

    Private NotInheritable Class LedgeHolder
        Public Shared Sub Invoke(ByVal Ctrl As Label, ByVal Value As Color)
            Ctrl.ForeColor = Value
        End Sub
    End Class

    Private NotInheritable Class SentinelCricket
        Public Shared Sub Invoke(ByVal Ctrl As Label, ByVal Value As Color)
            Ctrl.BackColor = Value
        End Sub
    End Class

    Private NotInheritable Class Holder032
        Public Shared Sub Invoke(ByVal Ctrl As Label, ByVal Value As Image)
            Ctrl.Image = Value
        End Sub
    End Class

    Private NotInheritable Class SingletonHolder43
        Public Shared Sub Invoke(ByVal Ctrl As Label, ByVal Value As ContentAlignment)
            Ctrl.TextAlign = Value
        End Sub
    End Class

    Private NotInheritable Class PrismHolder
        Public Shared Sub Invoke(ByVal Ctrl As ProgressBarControl, ByVal Value As Integer)
            Ctrl.Position = Value
        End Sub
    End Class

    Private NotInheritable Class Sentinel114
        Public Shared Function Invoke(ByVal Ctrl As ProgressBarControl) As ProgressBarProperties
            Return Ctrl.Properties
        End Function
    End Class

    Private NotInheritable Class ServiceHolder32
        Public Shared Sub Invoke(ByVal Properties As ProgressBarProperties, ByVal Value As Integer)
            Properties.Maximum = Value
        End Sub
    End Class
#End Region

#Region "Colours"
    Private NotInheritable Class SingletonHolder41
        Public Shared Function InvokeStatic() As Color
            Return Color.White
        End Function
    End Class

    Private NotInheritable Class Holder057
        Public Shared Function InvokeStatic() As Color
            Return Color.Black
        End Function
    End Class

    Private NotInheritable Class ServiceHolder84
        Public Shared Function InvokeStatic() As Color
            Return Color.Green
        End Function
    End Class

    Private NotInheritable Class SentinelUmbrella
        Public Shared Function InvokeStatic() As Color
            Return Color.Red
        End Function
    End Class
#End Region

#Region "Strings and values"
    Private NotInheritable Class GorseHolder
        Public Shared Function InvokeStatic(ByVal Value As String) As Integer
            Return Integer.Parse(Value)
        End Function
    End Class

    Private NotInheritable Class SingletonHolder039
        Public Shared Function InvokeStatic(ByVal Format As String, ByVal Arg0 As Object) As String
            Return String.Format(Format, Arg0)
        End Function
    End Class

    Private NotInheritable Class SingletonHolder1373
        Public Shared Function InvokeStatic(ByVal Format As String, ByVal Arg0 As Object, ByVal Arg1 As Object) As String
            Return String.Format(Format, Arg0, Arg1)
        End Function
    End Class

    Private NotInheritable Class SingletonHolder0202
        Public Shared Function InvokeStatic(ByVal Str0 As String, ByVal Str1 As String) As String
            Return String.Concat(Str0, Str1)
        End Function
    End Class

    Private NotInheritable Class SingletonHolder033
        Public Shared Function InvokeStatic(ByVal Value As String) As Boolean
            Return String.IsNullOrEmpty(Value)
        End Function
    End Class

    Private NotInheritable Class Sentinel059
        Public Shared Function InvokeStatic(ByVal StrA As String, ByVal StrB As String, ByVal IgnoreCase As Boolean) As Integer
            Return String.Compare(StrA, StrB, IgnoreCase)
        End Function
    End Class

    Private NotInheritable Class SentinelWalrus
        Public Shared Function Invoke(ByVal Value As String, ByVal OldValue As String, ByVal NewValue As String) As String
            Return Value.Replace(OldValue, NewValue)
        End Function
    End Class

    Private NotInheritable Class ValeHolder
        Public Shared Function Invoke(ByVal Value As String, ByVal StartIndex As Integer, ByVal Inserted As String) As String
            Return Value.Insert(StartIndex, Inserted)
        End Function
    End Class

    Private NotInheritable Class ServiceHolder46
        Public Shared Function InvokeStatic() As DateTime
            Return DateTime.Now
        End Function
    End Class

    Private NotInheritable Class SentinelNoodle
        Public Shared Sub InvokeStatic(ByVal Level As RenleTro.Logger.LogLevel, ByVal Format As String, ByVal Args() As Object)
            RenleTro.Logger.Log(Level, Format, Args)
        End Sub
    End Class
#End Region

#Region "Print run, tags and observations"
    Private NotInheritable Class SingletonHolder1393
        Public Shared Function InvokeStatic(ByVal Record As CWSRFIDRecord, ByVal Quantity As Integer) As PrintRun
            Return New PrintRun(Record, Quantity)
        End Function
    End Class

    Private NotInheritable Class SingletonHolder097
        Public Shared Function Invoke(ByVal Run As PrintRun) As String
            Return Run.ItemNumber
        End Function
    End Class

    Private NotInheritable Class ServiceHolder137
        Public Shared Function Invoke(ByVal Run As PrintRun) As String
            Return Run.RunNumber
        End Function
    End Class

    Private NotInheritable Class ServiceHolder106
        Public Shared Function Invoke(ByVal Run As PrintRun) As String
            Return Run.OrderNumber
        End Function
    End Class

    Private NotInheritable Class Sentinel008
        Public Shared Function Invoke(ByVal Run As PrintRun) As String
            Return Run.Dimension
        End Function
    End Class

    Private NotInheritable Class Holder073
        Public Shared Function Invoke(ByVal Run As PrintRun) As Boolean
            Return Run.IsDone()
        End Function
    End Class

    Private NotInheritable Class ServiceHolder31
        Public Shared Sub Invoke(ByVal Manager As TagManager, ByVal Value As String)
            Manager.ItemNumber = Value
        End Sub
    End Class

    Private NotInheritable Class ProcessCodeHolder
        Public Shared Sub Invoke(ByVal Manager As TagManager, ByVal Value As Byte)
            Manager.ProcessCode = Value
        End Sub
    End Class

    Private NotInheritable Class SingletonHolder94
        Public Shared Function Invoke(ByVal Manager As TagManager) As CALVENEX96
            Return Manager.GetNextTag()
        End Function
    End Class

    Private NotInheritable Class Sentinel120
        Public Shared Function Invoke(ByVal Tag As CALVENEX96) As String
            Return Tag.GetTagHex()
        End Function
    End Class

    Private NotInheritable Class SingletonHolder67
        Public Shared Function Invoke(ByVal Config As AppConfig) As Boolean
            Return Config.LabelTagUMIBitSet
        End Function
    End Class

    Private NotInheritable Class SingletonHolder103
        Public Shared Function Invoke(ByVal Config As AppConfig) As String
            Return Config.StationName
        End Function
    End Class

    Private NotInheritable Class SlateHolder
        Public Shared Function InvokeStatic(ByVal TagData As String, ByVal RunNumber As String, ByVal OrderNumber As String, ByVal Dimension As String) As String
            Return ZebraConfig.BuildLabel(TagData, RunNumber, OrderNumber, Dimension)
        End Function
    End Class

    Private NotInheritable Class Holder142
        Public Shared Sub Invoke(ByVal Printer As PrinterControl, ByVal ZPL As String)
            Printer.Print(ZPL)
        End Sub
    End Class

    Private NotInheritable Class AvailabilityHolder
        Public Shared Function Invoke(ByVal Printer As PrinterControl) As Boolean
            Return Printer.IsConnected
        End Function
    End Class

    Private NotInheritable Class SentinelLemur
        Public Shared Function InvokeStatic(ByVal Reply As String) As RFIDPrintLogRecord
            Return RFIDPrintLogRecord.Parse(Reply)
        End Function
    End Class

    Private NotInheritable Class Holder118
        Public Shared Function Invoke(ByVal Record As RFIDPrintLogRecord) As String
            Return Record.ToString()
        End Function
    End Class

    Private NotInheritable Class Holder103
        Public Shared Function InvokeStatic(ByVal TagHex As String) As CALVENEX96
            Return CALVENEX96.TryConvertTagHexToCALVENEX96(TagHex)
        End Function
    End Class

    Private NotInheritable Class VelvetHolder
        Public Shared Function InvokeStatic() As TagObservation
            Return New TagObservation()
        End Function
    End Class

    Private NotInheritable Class Holder089
        Public Shared Sub Invoke(ByVal Observation As TagObservation, ByVal Tag As EPCEncoding)
            Observation.SetTag(Tag)
        End Sub
    End Class

    Private NotInheritable Class PineHolder
        Public Shared Function Invoke(ByVal Client As CoreClientControl, ByVal Observation As TagObservation) As Boolean
            Return Client.WriteObservation(Observation)
        End Function
    End Class

    Private NotInheritable Class SentinelJacket
        Public Shared Function Invoke(ByVal Validator As FormValidator) As Boolean
            Return Validator.IsValid
        End Function
    End Class
#End Region

End Class
