''' <summary>
''' Fixed texts and patterns of the main window.
''' </summary>
Public NotInheritable Class Texts
    Public Const VersionLabelText As String = "Version {0}"
    ''' <summary>
    ''' A run number is digits only.
    ''' </summary>
    Public Const RunNumberPattern As String = "^[0-9]+$"
    Public Const PanelSizeLabelFormattedTextLong As String = "{0} x {1}"
    Public Const ProcessCodeLabelFormattedText As String = "{0} - {1}"
End Class

''' <summary>
''' Start-up options of the program.
''' </summary>
Public NotInheritable Class Options
    ''' <summary>
    ''' Set by the command-line switch /PrintTestLabel: the printer prints a test label each time it
    ''' connects.
    ''' </summary>
    Public Shared ReadOnly OptionPrintTestLabel As Boolean =
        Environment.GetCommandLineArgs().Contains("/PrintTestLabel", StringComparer.OrdinalIgnoreCase)
End Class
