''' <summary>
''' A tag that names the item it labels: what the label printer's validation scan reads.
''' </summary>
<CLSCompliant(False)> _
Public Interface IAWCTag
  ReadOnly Property ItemNumber() As String
  ReadOnly Property ItemDescription() As String
End Interface
