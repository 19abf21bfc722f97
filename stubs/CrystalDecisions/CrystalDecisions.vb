' Stand-in for SAP's Crystal Reports runtime, which does not run here: only the members that
' HDH2CR calls. The viewer shows the report's file name and its data table's rows in a grid.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Friend FileName As String
        Friend DataSource As DataTable

        ' A newly loaded report has no data until SetDataSource is called again.
        Public Sub Load(ByVal filename As String)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Report not found: " & filename, filename)
            Me.FileName = filename
            DataSource = Nothing
        End Sub

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            DataSource = dataTable
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    Public Enum ToolPanelViewType
        None
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl
        Public Property ToolPanelView As ToolPanelViewType
        Public Property ReportSource As Object
        Private ReportName As New Label With {.Dock = DockStyle.Top}
        Private Rows As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}

        Public Sub New()
            Controls.AddRange({Rows, ReportName})
        End Sub

        ' Reads the report when the window is shown, so a Load after ReportSource was set counts.
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Dim Report As CrystalReports.Engine.ReportDocument = ReportSource
            ReportName.Text = Path.GetFileName(Report.FileName)
            Rows.DataSource = Report.DataSource
        End Sub
    End Class
End Namespace
