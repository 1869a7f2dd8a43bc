' Stand-in for DevExpress XtraEditors (SimpleButton, ProgressBarControl), which is not to be had
' here: a plain Windows Forms Button and ProgressBar with only the members the label printer calls.
Imports System.Windows.Forms

Namespace XtraEditors

    Public Class SimpleButton
        Inherits Button
    End Class

    Public Class ProgressBarControl
        Inherits ProgressBar

        Private ReadOnly _properties As ProgressBarProperties

        Public Sub New()
            _properties = New ProgressBarProperties(Me)
        End Sub

        ''' <summary>The bar's value, between 0 and Properties.Maximum.</summary>
        Public Property Position As Integer
            Get
                Return Value
            End Get
            Set(ByVal value As Integer)
                Me.Value = value
            End Set
        End Property

        Public ReadOnly Property Properties As ProgressBarProperties
            Get
                Return _properties
            End Get
        End Property
    End Class

    Public Class ProgressBarProperties
        Private ReadOnly _bar As ProgressBar

        Friend Sub New(ByVal bar As ProgressBar)
            _bar = bar
        End Sub

        Public Property Maximum As Integer
            Get
                Return _bar.Maximum
            End Get
            Set(ByVal value As Integer)
                _bar.Maximum = value
            End Set
        End Property
    End Class

End Namespace
