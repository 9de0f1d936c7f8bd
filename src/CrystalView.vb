''' <summary>
''' The report viewer: on load opens RepPath as a ReportDocument, sets parameter i to Value(i) and
''' shows it in CRV.
''' </summary>
Public Class CrystalView
    Inherits System.Windows.Forms.Form

    Public Property RepPath As String
    Public Property Value As New List(Of Object)
    Public WithEvents CRV As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(CRV) : Size = New Size(800, 600) : Text = "Preview"
    End Sub

    Public Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Report.Load(RepPath)
        For i = 0 To Value.Count - 1
            Report.SetParameterValue(i, Value(i))
        Next
        CRV.ReportSource = Report
    End Sub
End Class
