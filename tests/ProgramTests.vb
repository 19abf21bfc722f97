<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time because they share the registry key, the files next to the exe and the
''' Application.OpenForms list that Windows scans.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' The Main tests delete or create this LocalMachine key to choose between the download dialog
    ''' and going on to Main2.
    ''' </summary>
    Private Const Key As String = "SOFTWARE\SAP BusinessObjects\Crystal Reports for .NET Framework 4.0\Shared"
    Private ReadOnly Dir As String = Path.GetDirectoryName(Application.ExecutablePath)
    ''' <summary>
    ''' The tests expect tool.t to give three tools, the second being FRAESER_10.
    ''' </summary>
    Private ReadOnly Tool As String = Path.Combine(Dir, "tool.t")
    Private ReadOnly Xml As String = Path.Combine(Dir, "HDH.xml")

    ' Runs a job; a timer notes each window that it opens (a message's text, or a form's size and
    ' the texts and grid rows of the form and its controls) and closes it.
    Private Function Windows(ByVal job As Action) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Tick As New Timer With {.Interval = 200}
        AddHandler Tick.Tick,
            Sub()
                ' ToList copies the list first, because closing a form removes it from
                ' Application.OpenForms during the loop.
                For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' Only a message box form has the private msgbox_text field; any other form is
                    ' noted as its size plus Describe, for example 850x1200|tool.t|3 rows|HDH.rpt.
                    Dim Msg = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Seen.Add(If(Msg Is Nothing, F.Width & "x" & F.Height & Describe(F), Msg.GetValue(F)))
                    F.Close()
                Next
            End Sub
        Tick.Start()
        ' The Windows Forms timer ticks only while the job pumps messages, as a modal dialog does,
        ' so a job that shows no window gives an empty list.
        job()
        Tick.Dispose()
        Return Seen
    End Function

    Private Function Describe(ByVal C As Control) As String
        ' Each non-empty text gets a leading bar, and children follow their parent depth-first in
        ' Controls order.
        Dim Text As String = If(C.Text = "", "", "|" & C.Text)
        If TypeOf C Is DataGridView Then Text &= "|" & CType(C, DataGridView).RowCount & " rows"
        For Each Child As Control In C.Controls
            Text &= Describe(Child)
        Next
        Return Text
    End Function

    Private Function ToolsInXml() As DataTable
        Dim Tools As New DataTable
        Tools.ReadXml(Xml)
        Return Tools
    End Function

    <Fact>
    Public Sub MainWithoutTheRuntimeShowsOnlyTheDownloadDialog()
        ' Passing False means no error is raised when the key is already absent.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        Dim Shown As String = Assert.Single(Windows(Sub() Program1.Main({})))
        Assert.Contains("|Crystal Report Runtime missed|", Shown)
        Assert.Contains("|https://userapps.support.sap.com/sap/support/knowledge/en/2977776|", Shown)
    End Sub

    <Fact>
    Public Sub MainWithTheRuntimeGoesOnToMain2()
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Key)
        Dim Missing As String = Path.Combine(Dir, "missing.t")
        Assert.Equal({Missing & "existiert nicht"}, Windows(Sub() Program1.Main({Missing})))
    End Sub

    <Fact>
    Public Sub Main2WithoutArgumentAsksForAToolTable()
        Assert.Contains("|Select a Tool Table|", Assert.Single(Windows(Sub() Program1.Main2({}))))
    End Sub

    <Fact>
    Public Sub Main2StopsAtTheExpiryDate()
        File.Delete(Xml)
        Assert.Contains("Software nicht mehr aktuell", Assert.Single(Windows(Sub() Program1.Main2({Tool}))))
        ' The expiry check must stop before HDH.xml is written.
        Assert.False(File.Exists(Xml))
    End Sub

    <Fact>
    Public Sub Main3StopsWithoutHdhRptNextToTheExe()
        Dim Rpt As String = Path.Combine(Dir, "HDH.rpt")
        ' The report is moved aside and put back in Finally, because later tests need it.
        File.Move(Rpt, Rpt & ".away")
        Try
            Assert.Contains("Die HDH.rpt befindet sich nicht", Assert.Single(Windows(Sub() Program1.Main3(Tool, {Tool}))))
        Finally
            File.Move(Rpt & ".away", Rpt)
        End Try
    End Sub

    <Fact>
    Public Sub Main3RejectsAToolTableOfTwoLines()
        Dim TwoLines As String = Path.Combine(Dir, "two-lines.t")
        ' The first two lines of tool.t make an input that fails the format check.
        File.WriteAllLines(TwoLines, File.ReadAllLines(Tool).Take(2))
        Assert.Equal({"Tool.t entspricht nicht den Vorgaben" & vbCrLf & "Funktion beendet"}, Windows(Sub() Program1.Main3(TwoLines, {TwoLines})))
    End Sub

    <Fact>
    Public Sub Main3WritesEachToolToHdhXml()
        File.Delete(Xml)
        Windows(Sub() Program1.Main3(Tool, {Tool}))
        Dim Tools As DataTable = ToolsInXml()
        Assert.Equal({"T", "NAME", "L", "R", "TYP", "CUR_TIME", "DOC", "ToolPic"}, Tools.Columns.Cast(Of DataColumn).Select(Function(C) C.ColumnName))
        Assert.Equal(3, Tools.Rows.Count)
        ' DBNull in ToolPic joins as an empty string, which gives the trailing bar.
        Assert.Equal("2|FRAESER_10|75|5|12|1.5|Schaftfraeser HSS|", String.Join("|", Tools.Rows(1).ItemArray))
    End Sub

    <Fact>
    Public Sub Main3GivesToolPicToTheTypesWithAPicture()
        Windows(Sub() Program1.Main3(Tool, {Tool}))
        Dim Tools As DataTable = ToolsInXml()
        ' Row 0's picture is stored as bytes that must decode as an image, while row 1's tool type
        ' is expected to have no picture.
        Assert.NotNull(Image.FromStream(New MemoryStream(CType(Tools.Rows(0)("ToolPic"), Byte()))))
        Assert.True(Tools.Rows(1).IsNull("ToolPic"))
    End Sub

    <Fact>
    Public Sub Main3ShowsTheReportWindow()
        Assert.Equal({"850x1200|tool.t|3 rows|HDH.rpt"}, Windows(Sub() Program1.Main3(Tool, {Tool})))
    End Sub

    <Fact>
    Public Sub Main3ShowsTheReportOfASecondArgument()
        Dim Other As String = Path.Combine(Dir, "Other.rpt")
        File.WriteAllText(Other, "")
        ' An empty file is enough here, and the window text then ends with Other.rpt instead of
        ' HDH.rpt.
        Assert.Equal({"850x1200|tool.t|3 rows|Other.rpt"}, Windows(Sub() Program1.Main3(Tool, {Tool, Other})))
    End Sub

    <Fact>
    Public Sub Main3NamesAMissingSecondReport()
        Dim Missing As String = Path.Combine(Dir, "Missing.rpt")
        ' Only the path's presence in the message is checked, not its wording.
        Assert.Contains(Missing, Assert.Single(Windows(Sub() Program1.Main3(Tool, {Tool, Missing}))))
    End Sub
End Class
