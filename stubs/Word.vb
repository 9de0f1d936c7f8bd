' Stand-in for Word's interop types (Word is a host program): the members RPT_IN.OpenWordDocument
' names. Nothing in Rep1 calls it.
Namespace Microsoft.Office.Interop.Word
    <System.Runtime.InteropServices.ProgId("Word.Application")>
    Public Class Application
        Public ReadOnly Property Documents As New Documents
        Public Property Visible As Boolean
    End Class

    Public Class Documents
        Public Function Open(FileName As Object) As Document
            Return New Document
        End Function
    End Class

    Public Class Document
    End Class
End Namespace
