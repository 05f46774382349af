Imports System.IO
Imports Lorvonia.TTReports
Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json

''' <summary>
''' ReportsDemo session.xml [folder]: writes the session's reports into HTML files in the folder,
''' the session log's export data as JSON, and shows each report's options beside a browser.
''' </summary>
Module ReportsDemo
    Sub Main(ByVal args() As String)
        ' Loading only when a path is given makes a missing argument and a session that Load
        ' returns as Nothing end the same way, with the usage line and exit code 1.
        Dim session As TTSession = If(args.Length > 0, TTSession.Load(args(0)), Nothing)
        If session Is Nothing Then
            Console.Error.WriteLine("Usage: ReportsDemo session.xml [output folder]")
            Environment.Exit(1)
        End If
        Dim folder As String = If(args.Length > 1, args(1), ".")
        Directory.CreateDirectory(folder)
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        For Each report As TTBaseSessionReport In {New TTAnswerKeyQuestionListReport, New TTSessionLogReport, New TTTeamPointsReport}
            ' The report's type name without an extension, such as out\TTSessionLogReport for the
            ' folder out, gives both the .html and the .json file name.
            Dim name As String = Path.Combine(folder, report.GetType().Name)
            report.Session = New TTSessionVersion(session)
            report.ExportFileName = name & ".html"
            Dim html As String = Nothing
            report.InitiateReport(html, True, True)
            Console.WriteLine(report.ExportFileName)
            ' ExportData may be Nothing, and then no .json file is written for that report.
            If report.ExportData IsNot Nothing Then
                File.WriteAllText(name & ".json", JsonConvert.SerializeObject(report.ExportData, Formatting.Indented))
                Console.WriteLine(name & ".json")
            End If

            Dim browser As New WebBrowser With {.Dock = DockStyle.Fill}
            Dim options As BaseReportOptions = report.GetOptions(browser)
            ' A report with no options panel gets no tab, though its files above are already
            ' written.
            If options Is Nothing Then Continue For
            Dim page As New TabPage(report.GetType().Name)
            options.Dock = DockStyle.Left
            page.Controls.Add(browser)
            ' The Fill browser is added before the Left options panel because docking lays out the
            ' later-added control first, so the browser takes only the space the panel leaves.
            page.Controls.Add(options)
            tabs.TabPages.Add(page)
            browser.DocumentText = html
        Next
        Dim form As New Form With {.Text = "Reports of " & session.PlainFileName, .Size = New Size(900, 500)}
        form.Controls.Add(tabs)
        Application.Run(form)
    End Sub
End Module
