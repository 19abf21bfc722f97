' Checks that the Crystal Reports runtime is present, lets the user pick a fixed-width tool table
' file, works out column widths from its header line, parses the data rows into a DataTable with a
' picture for each tool type, and shows the result in a Crystal report. Control passes from Main
' to Main2 to Main3, and each step stops with a message box when its precondition fails. Main3
' fills the module-level DT with one row per header column (ID, name, width). That table then sets
' the parser widths, the report table's columns and the mapping of each parsed field. The report
' table is also written as XML with schema next to the executable.
Imports System.IO
Imports System.Runtime
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Module Program1
    ''' <summary>
    ''' Holds one row per header column, in file order. Its rows are renamed in Main3 and then read
    ''' by name when parsed fields are copied, so the row order must match the field order.
    ''' </summary>
    Private DT As New DataTable
    ''' <summary>
    ''' Shared loop counter used by every loop in Main3. No two of those loops are nested, so
    ''' reusing it is harmless.
    ''' </summary>
    Private I As Long

    <STAThread>
    Public Sub Main(Optional ByVal args() As String = Nothing)
        Dim strKeys() As String = Nothing    'null initialization of strKeys ... otherwise Error String Is empty
        Try
            strKeys = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\SAP BusinessObjects\Crystal Reports for .NET Framework 4.0\Shared").GetValueNames
        Catch ex As Exception
        End Try
        If strKeys Is Nothing Then
            frmMsgBox.Text = "Crystal Report Runtime missed"
            frmMsgBox.LinkLabel1.Text = "https://userapps.support.sap.com/sap/support/knowledge/en/2977776"
            frmMsgBox.Label1.Text = "zur Visualisierung der Reports wird die SAP Crystal Roports Runtime 64-Bit benötigt" & vbCrLf &
            "bitte intstallieren Sie diese " & vbCrLf & "Download direkt von SAP unter "
            frmMsgBox.Label2.Text = "JalviLin übernimmt keine Haftung für die verlinkte Seite !"
            frmMsgBox.ShowDialog()
            Exit Sub
        End If
        Main2(args)
    End Sub
    Public Sub Main2(Optional ByVal args() As String = Nothing)
        Dim FN As String
        ' With no argument the file comes from a dialog; otherwise the first argument is the table
        ' path.
        If args.Length = 0 Then
            Dim oFD As New OpenFileDialog
            oFD.Filter = "HDH-ToolTable|*.t"
            oFD.Title = "Select a Tool Table"
            Dim DR As DialogResult = oFD.ShowDialog
            If DR = DialogResult.Abort Or oFD.FileName = "" Then Exit Sub
            FN = oFD.FileName
        Else
            FN = args(0)
        End If
        Console.WriteLine(FN)
        If My.Computer.FileSystem.FileExists(FN) Then
        Else
            MsgBox(FN & "existiert nicht")
            Exit Sub
        End If

        ' Compared with the current UTC time expressed as an OLE Automation day count; once that
        ' count is larger, processing stops.
        Dim Date10160 As Double = 45750
        Dim DateNow As Double
        DateNow = DateTime.UtcNow.ToOADate
        If DateNow > Date10160 Then
            MsgBox("Software nicht mehr aktuell - gerne melden Sie sich für ein Update bei www.jalvilin.example unter 0049 123 4567890")
            Exit Sub
        End If
        Main3(FN, args)
    End Sub
    Public Sub Main3(ByVal FN As String, ByVal args() As String)
        ' The executable's folder holds the report template and receives the XML output.
        Dim FP As String = Path.GetDirectoryName(Application.ExecutablePath)
        If My.Computer.FileSystem().FileExists(FP & "\" & "HDH.rpt") Then
        Else
            MsgBox("Die HDH.rpt befindet sich nicht im Verzeichnis in dem die exe ausgeführt wird" & vbCrLf & "Bitte kopieren sie entweder die HDH.rpt in das Verzeichnis der exe oder die exe in das Verzeichnis in dem sie die HDH.rpt reportieren wollen.")
            Exit Sub
        End If

        Try
            Dim Reader As New StreamReader(FN)

            Dim line1 As String = Reader.ReadLine()
            Dim Line2 As String = Reader.ReadLine()
            Dim Line3 As String = Reader.ReadLine()


            Reader.Close()
            ' In VB, comparing a string with Nothing is also true for an empty string. A file with
            ' fewer than three lines, or an empty third line, is therefore rejected.
            If Line3 = Nothing Then
                MsgBox("Tool.t entspricht nicht den Vorgaben" & vbCrLf & "Funktion beendet")
                Exit Sub
            End If

            Dim L() As Integer = Nothing
            Dim H() As String = Nothing
            ReDim Preserve L(0)
            DT = New DataTable
            DT.Columns.Add("ID")
            DT.Columns.Add("Name")
            DT.Columns.Add("Length")

            Dim J As Integer = 1      'Länge der einzelnen Spalten als Eigenschaftsfeld
            Dim C As Integer = 0      'counter für die Anzahl der Spalten
            ' Splitting on single spaces turns each run of n spaces into n-1 empty entries. Each
            ' empty entry widens the gap J that belongs to the previous column.
            Dim X() As String = Split(Line2, " ")      'Zeile 2 enthält die Spaltenüberschriften
            For I = 0 To X.Count - 1
                If X(I) <> "" Then      'Die einzelnen Spaltenüberschriften mit den Abständen
                    '                       Spalte wird als neue eingetragen                     Spaltenwerte ändern sich auf ""
                    ReDim Preserve L(C), H(C)
                    If C > 0 Then
                        L(C - 1) = L(C - 1) + J
                        DT.Rows(C - 1)("Length") += J 'Die zusätzlichen Werte ("Zusätzlich wegen den größeren Abständen") zur alten Spalte hinzufügen
                    End If
                    L(C) = X(I).Length      'Länge der einzelne Spalte ermitteln
                    H(C) = X(I)             'Spaltennamen zwischenspeichern
                    DT.Rows.Add(New Object() {C, X(I), X(I).Length}) 'im Datentable speichern
                    'Zeile an der Stelle und letztes Eigenschaftsfeld = Spaltenlänge vom Datatable
                    C += 1      'jede Spaltenüberschrift erhöht den Counter von Spalten
                    J = 1
                Else
                    J += 1      'Erst nach und nach alle Abstände zwischen den Spalten ermitteln
                End If
            Next
            L(C - 1) = L(C - 1) + J     'Letzten Wert der Spalte hinzufügen
            DT.Rows(C - 1)("Length") += J

            ' Only entries up to Count-2 are filled, so the last width stays 0. TextFieldParser
            ' treats a last width of zero or less as variable, so the final field runs to the end
            ' of each line.
            Dim KL(DT.Rows.Count - 1) As Integer
            For I = 0 To DT.Rows.Count - 2
                KL(I) = DT.Rows(I)("Length")
            Next

            Dim parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(FN)
            parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.FixedWidth
            parser.FieldWidths = KL


            'creates a columns (easy way!)
            Dim DT0 As New DataTable
            DT0.TableName = "HDH-TOOL"
            For I = 0 To DT.Rows.Count - 1
                Select Case DT.Rows(I)("Name")
                    Case "DIRECT."
                        DT.Rows(I)("Name") = "DIRECT"
                    Case "TT:L-OFFS"
                        DT.Rows(I)("Name") = "L-OFFS"
                    Case "TT:R-OFFS"
                        DT.Rows(I)("Name") = "R-OFFS"
                    Case "CUR.TIME"
                        DT.Rows(I)("Name") = "CUR_TIME"
                    Case "CUT."
                        DT.Rows(I)("Name") = "CUT"
                End Select
                DT0.Columns.Add(DT.Rows(I)("Name"))
            Next
            ' Typed as a byte array so each row can carry the BMP bytes produced below.
            DT0.Columns.Add("ToolPic", System.Type.GetType("System.Byte[]"))

            ' Create variables to get your data
            Dim currentRow As String()
            Dim tRow As DataRow
            Dim rReportDocument As ReportDocument

            parser.ReadLine()       'Überschriften lesen überflüssig
            parser.ReadLine()
            While Not parser.EndOfData   'eigentlicher Datenteil (perfekt)
                'hier lese ich alle Zeilen ein
                Try
                    tRow = DT0.NewRow()
                    currentRow = parser.ReadFields()
                    For I = 0 To currentRow.Count - 1
                        tRow(DT.Rows(I)("Name")) = currentRow.GetValue(I)
                    Next
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                End Try

                'here I want to add the Picture
                Dim tImage As Image = Nothing

                Dim imgManager As New Images.ImageManager
                Dim imageStream As New MemoryStream

                Try
                    ' A missing or null TYP value cannot become a String. The resulting exception
                    ' ends reading, and rows read so far are kept.
                    Dim TypKeyCell As String = tRow("TYP")
                Catch ex As Exception
                    Exit While
                End Try
                Dim TypKey As String = tRow("TYP")    'String
                ' A one-character type such as "5" becomes "05" before the image lookup.
                If TypKey.Length = 1 Then
                    TypKey = "0" & TypKey
                End If
                tImage = imgManager(TypKey)    ' gets the image for the tool type
                ' Rows with no image for their type keep a null ToolPic.
                If Not tImage Is Nothing Then
                    tImage.Save(imageStream, System.Drawing.Imaging.ImageFormat.Bmp)
                    Dim imageBytes() As Byte = imageStream.ToArray()

                    tRow("ToolPic") = imageBytes
                End If
                'Now add the new row to the datatable
                DT0.Rows.Add(tRow)
            End While

            parser.Close()

            rReportDocument = New ReportDocument()
            rReportDocument.Load(FP & "\" & "HDH.rpt")    'Im selben Ordner HDH.rpt muss sich der Report befinden
            ' Binds the parsed table to the template found in the executable's folder.
            rReportDocument.SetDataSource(DT0)

            Try
                Dim frmRep As New Form2(Nothing)
                frmRep.CrystalReportViewer1.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
                frmRep.CrystalReportViewer1.ReportSource = rReportDocument

                ' Written on every run and overwrites any earlier HDH.xml. The schema is included
                ' so the column types, including the byte column, are kept.
                DT0.WriteXml(FP & "\" & "HDH.xml", XmlWriteMode.WriteSchema)

                frmRep.Width = 850
                frmRep.Height = 1200
                If args.Length = 0 Then
                    frmRep.Text = FN
                Else
                    ' A second argument names another report file. It is loaded in place of
                    ' HDH.rpt and bound to the same table before the viewer is shown.
                    If args.Length = 2 Then
                        rReportDocument.Load(args(1))
                        rReportDocument.SetDataSource(DT0)
                    End If
                    frmRep.Text = System.IO.Path.GetFileName(FN)
                End If
                frmRep.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message())
            End Try
        Catch ex As Exception
            ' Catches failures from reading, parsing and loading the report, and shows them as a
            ' message instead of ending the program.
            MsgBox(ex.Message())
        End Try

    End Sub


End Module
