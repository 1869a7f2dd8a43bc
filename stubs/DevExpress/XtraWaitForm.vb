' Stand-in for DevExpress XtraWaitForm.ProgressPanel, which is not to be had here: a plain Windows
' Forms Panel. The label printer only creates it and shows or hides it.
Imports System.Windows.Forms

Namespace XtraWaitForm

    Public Class ProgressPanel
        Inherits Panel
    End Class

End Namespace
