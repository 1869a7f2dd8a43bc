Namespace Global.RenleTro.Windows.Forms

    ''' <summary>
    ''' Runs each added control's check when the control is validated, remembers the result and
    ''' reports it through ControlValidated.
    ''' </summary>
    Public Class FormValidator

        Public Delegate Function ValidateControlDelegate(ByVal Ctrl As Control) As Boolean
        Public Delegate Sub ControlValidatedDelegate(ByVal Validator As FormValidator, ByVal Ctrl As Control, ByVal IsValid As Boolean)

        Public Event ControlValidated As ControlValidatedDelegate

        Private ReadOnly _checks As New Dictionary(Of Control, ValidateControlDelegate)
        Private ReadOnly _results As New Dictionary(Of Control, Boolean)
        Private ReadOnly _errors As New Dictionary(Of Control, ErrorProvider)

        ''' <summary>
        ''' True when every added control passed its last check; a control not yet checked counts as
        ''' failed.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return _checks.Keys.All(Function(c) _results.ContainsKey(c) AndAlso _results(c))
            End Get
        End Property

        ''' <summary>
        ''' ErrorDisplay may be Nothing; when given, a failed check marks the control on it.
        ''' </summary>
        Public Sub AddControl(ByVal Ctrl As Control, ByVal ErrorDisplay As ErrorProvider, ByVal Check As ValidateControlDelegate)
            _checks(Ctrl) = Check
            If ErrorDisplay IsNot Nothing Then _errors(Ctrl) = ErrorDisplay
            AddHandler Ctrl.Validating, Sub(sender, e) Validate(Ctrl)
        End Sub

        Public Function Validate(ByVal Ctrl As Control) As Boolean
            Dim result As Boolean = _checks(Ctrl)(Ctrl)
            _results(Ctrl) = result
            If _errors.ContainsKey(Ctrl) Then _errors(Ctrl).SetError(Ctrl, If(result, "", "Invalid value"))
            RaiseEvent ControlValidated(Me, Ctrl, result)
            Return result
        End Function

    End Class

End Namespace
