' Stand-in for the Crystal Reports runtime (a Windows renderer that no registry serves): just what
' CrystalView calls. ReportDocument keeps the report's path and parameter values; the viewer draws
' them as text. Like the real viewer, it shows the wait cursor while it renders and the default
' cursor once done, after the form that holds it has been shown.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Public ReadOnly Property FileName As String
        Public ReadOnly Property ParameterValues As New List(Of Object)

        Public Sub Load(filename As String)
            _FileName = filename
        End Sub

        Public Sub SetParameterValue(index As Integer, val As Object)
            Do While ParameterValues.Count <= index
                ParameterValues.Add(Nothing)
            Loop
            ParameterValues(index) = val
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits Control

        Private Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Private Lines As New List(Of String)

        Public Property ReportSource As Object
            Get
                Return Report
            End Get
            Set(value As Object)
                Report = value : Cursor = Cursors.WaitCursor
                If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Render)) Else AddHandler HandleCreated, Sub() BeginInvoke(New MethodInvoker(AddressOf Render))
            End Set
        End Property

        Private Sub Render()
            Lines = New List(Of String) From {Report.FileName}
            Lines.AddRange(Report.ParameterValues.Select(Function(v, i) i & ": " & If(v, "").ToString))
            Invalidate() : Cursor = Cursors.Default
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawString(String.Join(vbLf, Lines), Font, Brushes.Black, 8, 8)
        End Sub
    End Class
End Namespace
