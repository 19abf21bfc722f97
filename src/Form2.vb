<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form2
    Inherits System.Windows.Forms.Form

    Friend WithEvents CrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer

    ''' <summary>
    ''' InitializeComponent must run first because it creates CrystalReportViewer1, which would
    ''' still be Nothing when ReportSource is assigned.
    ''' </summary>
    Public Sub New(ByVal ReportSource As Object)
        InitializeComponent()
        CrystalReportViewer1.ReportSource = ReportSource
    End Sub

    Private Sub InitializeComponent()
        Me.CrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
        Me.SuspendLayout()
        Me.CrystalReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CrystalReportViewer1.Name = "CrystalReportViewer1"
        Me.Controls.Add(Me.CrystalReportViewer1)
        Me.Name = "Form2"
        Me.ResumeLayout(False)
    End Sub
End Class
