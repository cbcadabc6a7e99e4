''' <summary>
''' Shows a report's FlowDocument before it is printed.
''' </summary>
Public Class PrintPreviewer

    Public Sub AddFlowDoc(ByVal doc As FlowDocument)
        FlowDocumentReader1.Document = doc
    End Sub
End Class
