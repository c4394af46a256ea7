' Code in the main form that sets up a custom system menu and a tray icon, and runs reports. The
' menu handler toggles always-on-top, takes screenshots, hides the form to the tray, and changes
' opacity or process priority. runReport builds an output file name from the settings and the
' report's format. It then runs each active query through runSQL, which binds the result to
' DataGridView1. Right after each query it calls a format-specific exporter, and at the end it may
' send the file by email. DataGridView1 is the only channel between a query and its export, so
' each export must run straight after its own query.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Declare our subclassed system menu object

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'Instantiate new system menu
        oSysMenu = New SubclassedSystemMenu(Handle.ToInt32)
        ' Created without being shown; it only becomes visible when the menu's minimize-to-tray
        ' item is chosen.
        oTrayIcon = New System.Windows.Forms.NotifyIcon()

        'Set the form defaults
        oSysMenu.SetAlwaysOnTop(Me.TopMost)
        ' Opacity is a fraction from 0 to 1 and the menu takes a percentage, so 0.85 is passed as
        ' 85.
        oSysMenu.SetTransparency(CShort(Me.Opacity * 100))
        ' Gives the menu the priority the process already has, so its marked item matches the real
        ' state at startup.
        oSysMenu.SetPriority(Process.GetCurrentProcess.PriorityClass)


        ' The tray icon's right-click menu, which has only an Open and a Close item.
        Me.mnuPopup = New System.Windows.Forms.ContextMenu
        Me.mnuItemOpen = New MenuItem
        Me.mnuItemClose = New MenuItem

        'Add our two menu items to our menu
        mnuPopup.MenuItems.AddRange(New MenuItem() {Me.mnuItemOpen, Me.mnuItemClose})

        'Define the properties for the two menu items
        mnuItemOpen.Index = 0
        mnuItemOpen.Text = "Open"

        mnuItemClose.Index = 1
        mnuItemClose.Text = "Close"

        'Add our menu to our NotifyIcon
        oTrayIcon.ContextMenu = mnuPopup

        ' Runs after the menu objects exist, so Load handlers reached through the base call can
        ' already use them.
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Captures this window as a bitmap and saves it to the desktop as a numbered BMP, without
    ''' overwriting older captures.
    ''' </summary>
    Private Sub TakeScreenshot()
        Dim iCount As Integer = 1
        Dim sPath As String
        'declare the screenshot object
        Dim oScreenGrab As Bitmap = ScreenCapture.GrabWindow(Me.Handle.ToInt32())

        sPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

        'make sure the screenshot isn't already there.
        Do Until Not File.Exists(Path.Combine(sPath, "screenshot " & iCount & ".bmp"))
            ' Probes names in order until one is free. If "screenshot 1.bmp" and "screenshot
            ' 2.bmp" exist, iCount stops at 3.
            iCount = iCount + 1
        Loop

        ' Builds the same name that the loop found free.
        oScreenGrab.Save(Path.Combine(sPath, "screenshot " & iCount.ToString & ".bmp"), Imaging.ImageFormat.Bmp)

        'Release the object
        oScreenGrab.Dispose()
        oScreenGrab = Nothing

    End Sub

    ''' <summary>
    ''' Routes each system menu command by its identifier. After any priority command, the menu is
    ''' refreshed from the priority actually in effect.
    ''' </summary>
    Private Sub oSysMenu_MenuClicked(ByVal ID As SubclassedSystemMenu.MenuIdentifier) Handles oSysMenu.MenuClicked
        Select Case ID
            Case SubclassedSystemMenu.MenuIdentifier.ID_ON_TOP
                'Boolean, so we just toggle it
                Me.TopMost = Not (Me.TopMost)
                oSysMenu.SetAlwaysOnTop(Me.TopMost)
            Case SubclassedSystemMenu.MenuIdentifier.ID_SCREENSHOT
                TakeScreenshot()
            ' Records the window state and taskbar flag before hiding, then shows the tray icon
            ' with the form's icon and title.
            Case SubclassedSystemMenu.MenuIdentifier.ID_MINIMIZE_TO_TRAY
                'Save the form's state and TaskBar status. 
                FormWindowState = Me.WindowState
                FormShowInTaskBarState = Me.ShowInTaskbar

                ' From here the form comes back only through the tray menu's Open item, or ends
                ' through its Close item.
                Me.Visible = False
                'Set that icon, text and parameters
                oTrayIcon.Icon = Me.Icon
                oTrayIcon.Text = Me.Text
                oTrayIcon.Visible = True

            ' Treats the identifiers from ID_OPACITY_0 to ID_OPACITY_100 as a percentage offset
            ' from ID_OPACITY_0.
            Case SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0 To SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_100

                ' For an identifier 40 above ID_OPACITY_0, Opacity becomes 0.4 and the menu is
                ' told 40.
                Me.Opacity = (ID - SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0) / 100
                'And let the subclass know the value that they've chosen
                oSysMenu.SetTransparency(CShort(ID - SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0))

            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_LOWEST
                'Sets us to Idle
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Idle
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_BELOW_NORMAL
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.BelowNormal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_NORMAL
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Normal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.AboveNormal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_HIGH
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.High
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_REAL_TIME
                'DANGER DANGER		
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.RealTime
        End Select

        'Refresh the priority shown in the menu
        If ID >= SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_LOWEST And ID <= SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_REAL_TIME Then
            ' Reads the priority back from the process rather than trusting the requested value,
            ' so the menu shows what was really applied.
            oSysMenu.SetPriority(Process.GetCurrentProcess.PriorityClass)
        End If

    End Sub

    ''' <summary>
    ''' Hides the tray icon and makes the form visible again.
    ''' </summary>
    Private Sub mnuItemOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemOpen.Click

        oTrayIcon.Visible = False
        Me.Visible = True


    End Sub

    ''' <summary>
    ''' Hides the tray icon first, then closes the form.
    ''' </summary>
    Private Sub mnuItemClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemClose.Click
        oTrayIcon.Visible = False
        Me.Close()


    End Sub

    ''' <summary>
    ''' Looks up the report and then its query by name, runs the query on the connection named by
    ''' sql.connection, and binds the rows to DataGridView1 as a read-only view. It returns True
    ''' only on a successful fill. Every early Exit Function returns the Boolean default, False.
    ''' Passing active as True runs a query even when it is switched off.
    ''' </summary>
    Private Function runSQL(ByVal report_name As String, ByVal sql_name As String, Optional ByVal active As Boolean = False) As Boolean


        Dim report As reportType
        Dim sql As sqlType
        report = reports.Item(report_name)
        sql = report.sqls.Item(sql_name)
        ' Entries without an ID are treated as absent, and nothing runs.
        If report.ID Is Nothing Then Exit Function
        If sql.ID Is Nothing Then Exit Function

        If sql.name = "" Then Exit Function

        statusbar.Text = "Run SQL: " & sql.name


        If sql.active Or active Then

            Cursor.Current = Cursors.WaitCursor

            ' Only a Driver of exactly "ODBC" takes this branch; every other value goes through
            ' OLE DB.
            If connections.Item(sql.connection).Driver = "ODBC" Then
                Try
                    OdbcConn = New Odbc.OdbcConnection(Trim(connections.Item(sql.connection).str))
                    OdbcConn.Open()
                    Dim da As New OdbcDataAdapter(sql.sql, OdbcConn)
                    Dim ds As New DataSet()
                    ' Maps the adapter's default table name to "temp", so the lookup below finds
                    ' the result set.
                    da.TableMappings.Add("Table", "temp")
                    da.Fill(ds)


                    ' The view blocks editing, adding and deleting in the grid, so the exported
                    ' data is exactly what the query returned.
                    Dim dtview As New DataView(ds.Tables("temp"))
                    dtview.AllowDelete = False
                    dtview.AllowEdit = False
                    dtview.AllowNew = False
                    DataGridView1.DataSource = dtview
                    ' withData is set only when rows came back. runReport reads it later to decide
                    ' on the no-data email rule.
                    If dtview.Count > 0 Then sql.withData = True
                    statusbar.Text = "You can now check the result in  Data Tab"
                    runSQL = True

                Catch ex As Exception
                    ' Inside a Catch block the Err object holds the caught exception, so its
                    ' message is kept in the status bar and in sql.result.
                    statusbar.Text = "SQL Error " & sql.name & " " & Err.Description
                    sql.withData = False
                    sql.result = "Database error:" & Err.Description
                    runSQL = False
                Finally
                    ' Runs on success and on failure, so the ODBC connection is closed either way.
                    If OdbcConn IsNot Nothing Then OdbcConn.Close()
                End Try
            Else


                Try
                    ' This connection is never opened explicitly. Fill opens a closed connection
                    ' itself and closes it again when done.
                    OledbConn = New OleDbConnection(Trim(connections.Item(sql.connection).str))
                    Dim da As New OleDbDataAdapter(sql.sql, OledbConn)
                    Dim ds As New DataSet()
                    da.TableMappings.Add("Table", "temp")
                    da.Fill(ds)

                    Dim dtview As New DataView(ds.Tables("temp"))
                    dtview.AllowDelete = False
                    dtview.AllowEdit = False
                    dtview.AllowNew = False
                    DataGridView1.DataSource = dtview
                    If dtview.Count > 0 Then sql.withData = True
                    statusbar.Text = "You can now check the result in  Data Tab"

                    runSQL = True
                Catch ex As Exception
                    statusbar.Text = "SQL Error " & sql.name & " " & Err.Description
                    sql.withData = False
                    sql.result = "Database error:" & Err.Description
                    runSQL = False
                End Try


            End If

            ' Restored on both branches, whether or not the query failed.
            Cursor.Current = Cursors.Default

        Else
            ' An inactive query is logged under the report's name and the grid is left unchanged.
            logReport("SQL not active: ", report.name)
            statusbar.Text = "SQL not active, Abort."
        End If

    End Function


    ''' <summary>
    ''' Runs every active query of a report into one output file, then logs the outcome and sends
    ''' the file by email when that is requested and allowed. Passing active as True overrides the
    ''' report's own active flag, but not the flags of its queries.
    ''' </summary>
    Private Sub runReport(ByRef reportName As String, ByRef email As Boolean, Optional ByVal active As Boolean = False)

        Dim str As String
        Dim report As reportType
        report = reports.Item(reportName)
        If report.ID Is Nothing OrElse report.name = "" Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        ' Strips one trailing backslash from the saved report path so the joins below do not
        ' double it. "C:\Reports\" becomes "C:\Reports".
        If Mid(My.Settings.reportPath, My.Settings.reportPath.Length, 1) = "\" Then
            My.Settings.reportPath = Mid(My.Settings.reportPath, 1, My.Settings.reportPath.Length - 1)
        End If

        Dim filename As String = ""
        ' The extension follows the format. A non-empty appendFileName is used as a date-format
        ' pattern on the current time and joined with an underscore. Any format that matches none
        ' of these branches leaves filename empty.
        If report.format = "EXCEL" Or report.format = "XML Spreadsheet" Then
            If report.appendFileName = "" Then
                filename = My.Settings.reportPath & "\" & report.name & ".xls"
            Else
                filename = My.Settings.reportPath & "\" & report.name & "_" & Format(Now(), report.appendFileName) & ".xls"
            End If
        ElseIf InStr(report.format, "TEXT") > 0 Then
            If report.appendFileName = "" Then
                filename = My.Settings.reportPath & "\" & report.name & ".txt"
            Else
                filename = My.Settings.reportPath & "\" & report.name & "_" & Format(Now(), report.appendFileName) & ".txt"
            End If
        ElseIf InStr(report.format, "HTML") > 0 Then
            If report.appendFileName = "" Then
                filename = My.Settings.reportPath & "\" & report.name & ".htm"
            Else
                filename = My.Settings.reportPath & "\" & report.name & "_" & Format(Now(), report.appendFileName) & ".htm"
            End If
        End If

        ' A failure to create the folder is ignored here. CreateDirectory does nothing when the
        ' folder already exists.
        On Error Resume Next
        Directory.CreateDirectory(My.Settings.reportPath & "\")

        ' The folder is created even for an inactive report; only the export and email are
        ' skipped.
        If Not (report.active Or active) Then
            str = "Report not active: "
            logReport(str, report.name)
            statusbar.Text = "Report not active, Abort."
            Exit Sub
        End If

        ' From here on, any error jumps to err_trap, which logs it and ends the run.
        On Error GoTo err_trap

        str = "Report Start:"
        logReport(str, report.name)

        statusbar.Text = "Report:  " & report.name
        Dim sql As sqlType
        Dim cnt As Integer = 0
        For Each sql In report.sqls.Values
            ' Lets the window repaint and handle input between queries of a long report.
            Application.DoEvents()
            If sql.active Then
                ' runSQL must fill the grid before the export call, because the exporters read
                ' from DataGridView1.
                If runSQL(report.name, sql.name) Then
                    ' Only the first successful export passes True, so the file starts fresh.
                    ' Later queries are added to it. With three active queries, the first
                    ' overwrites and the next two append.
                    If cnt = 0 Then
                        If report.format = "EXCEL" Then
                            Call ExportToExcel(filename, sql.name, True, report.name)
                        ElseIf report.format = "XML Spreadsheet" Then
                            Call ExportToXMLSpreadsheet(filename, sql.name, True, report.name)
                        ElseIf report.format = "TEXT (tab delimited)" Or report.format = "INLINE TEXT (tab delimited)" Then
                            Call ExportToText(filename, vbTab, sql.name, True, report.name)
                        ElseIf report.format = "TEXT (semicolon delimited)" Or report.format = "INLINE TEXT (semicolon delimited)" Then
                            Call ExportToText(filename, ";", sql.name, True, report.name)
                        ElseIf report.format = "HTML Attachment" Or report.format = "INLINE HTML (SMTP Only)" Then
                            Call ExportToHTML(filename, sql.name, True, report.name)
                        End If
                        cnt += 1
                    Else
                        If report.format = "EXCEL" Then
                            Call ExportToExcel(filename, sql.name, False, report.name)
                        ElseIf report.format = "XML Spreadsheet" Then
                            Call ExportToXMLSpreadsheet(filename, sql.name, False, report.name)
                        ElseIf report.format = "TEXT (tab delimited)" Or report.format = "INLINE TEXT (tab delimited)" Then
                            Call ExportToText(filename, vbTab, sql.name, False, report.name)
                        ElseIf report.format = "TEXT (semicolon delimited)" Or report.format = "INLINE TEXT (semicolon delimited)" Then
                            Call ExportToText(filename, ";", sql.name, False, report.name)
                        ElseIf report.format = "HTML Attachment" Or report.format = "INLINE HTML (SMTP Only)" Then
                            Call ExportToHTML(filename, sql.name, False, report.name)
                        End If

                    End If

                End If

            End If
        Next

        statusbar.Text = "Report:  " & report.name & " DONE:" & filename
        Cursor.Current = Cursors.Default

        ' The email rule needs to know whether any query returned rows; one is enough.
        Dim have_data As Boolean
        have_data = False
        For Each sql In report.sqls.Values
            If sql.withData Then
                have_data = True
                Exit For
            End If
        Next

        Application.DoEvents()

        ' No email is sent when the caller passes False, when there are no recipients, or when the
        ' report asks for no email without data and every query came back empty.
        If email = False Or Trim(report.emails) = "" Or (email = True And report.emailOption = "no_data_no_email" And have_data = False) Then
            str = "SUCCESS: "
            logReport(str, report.name)
        Else

            ' The file name is passed even for the INLINE formats, which share their export calls
            ' with the file-based formats.
            If sendEmail(filename, report.name, True, report.format) Then
                str = "Success"
                logReport(str, report.name)
            Else
                str = "Email Failed"
                logReport(str, report.name)
            End If

        End If
        statusbar.Text = "Report:  " & report.name & " Done"

        Exit Sub

' Reached from any error after error handling was switched to err_trap. It logs the message and
' restores the cursor.
err_trap:
        statusbar.Text = "Report:  " & report.name & " ERROR: " & Err.Description
        str = "ERROR: " & Err.Description
        logReport(str, report.name)
        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Writes the current contents of DataGridView1 into a new worksheet named after the query,
    ''' using Excel automation. An empty filename opens a save dialog, and cancelling it returns
    ''' False. With overwrite set, any existing file is deleted first; otherwise an existing
    ''' workbook is opened and the sheet is added to it.
    ''' </summary>
    Private Function ExportToExcel(ByVal filename As String, ByVal name As String, _
                  ByVal overwrite As Boolean, _
                    ByVal report_name As String) As Boolean
        On Error GoTo err_trap

        If Len(filename) = 0 Then
            Me.SaveFileDialog1.Filter = "Excel File|*.xls"
            Me.SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            filename = SaveFileDialog1.FileName
            If Len(filename) = 0 Then Exit Function
        End If
        On Error GoTo err_trap

        Dim xlApp As Excel.Application
        Dim xlWb As Excel.Workbook
        Dim xlSheet As Excel.Worksheet
        Dim trimmed As Object
        Dim code As String
        Dim sheet_exists As Boolean
        Dim i, j As Integer

        trimmed = filename
        ' Cuts characters off the end until a backslash or the system's directory separator is
        ' reached, leaving the folder with its trailing separator. "C:\R\a.xls" becomes "C:\R\". A
        ' name with neither becomes "", and the export stops below.
        For i = Len(trimmed) To 1 Step -1
            If Mid(trimmed, i, 1) = "\" Or Mid(trimmed, i, 1) = IO.Path.DirectorySeparatorChar Then
                Exit For
            Else
                trimmed = Mid(trimmed, 1, Len(trimmed) - 1)
            End If
        Next i

        statusbar.Text = name & ", Export Start"
        Cursor.Current = Cursors.WaitCursor

        On Error Resume Next

        If trimmed = "" Or filename = "" Then
            Exit Function
        End If

        ' Deleting the file here makes the branch below create a new workbook.
        If overwrite AndAlso File.Exists(filename) Then Kill(filename)

        'Start Excel and get Application object
        xlApp = New Excel.Application
        ' Keeps Excel from showing prompts during the save, sheet deletion and close steps.
        xlApp.DisplayAlerts = False

        If Not File.Exists(filename) Then

            ' Saves the new workbook at once and trims it to a single sheet, so it holds only the
            ' sheets this code adds.
            xlWb = xlApp.Workbooks.Add
            xlApp.DisplayAlerts = False
            xlWb.SaveAs(filename)

            Do While xlWb.Sheets.Count > 1
                xlWb.Sheets(1).Delete()
            Loop

            xlWb.Save()

        Else
            'Open the existing workbook
            xlApp.Workbooks.Open(filename)
            ' The Excel instance was just started, so the workbook opened above is the first in
            ' its collection.
            xlWb = xlApp.Workbooks.Item(1)

        End If

        On Error GoTo err_trap

        ' The new sheet is added before the duplicate check, so the check also sees it under its
        ' default name.
        xlSheet = xlWb.Sheets.Add

        sheet_exists = False
        For j = 1 To xlWb.Sheets.Count
            ' Excel limits sheet names to 31 characters, so the comparison uses the same truncated
            ' name that will be assigned.
            If CType(xlWb.Sheets(j), Excel.Worksheet).Name = Mid(name, 1, 31) Then
                sheet_exists = True
                Exit For
            End If
        Next j

        If sheet_exists = False Then
            xlSheet.Name = Mid(name, 1, 31)
        Else
            ' A name already in use gets the first 29 characters plus "_1", which is again at most
            ' 31 characters.
            xlSheet.Name = Mid(name, 1, 29) & "_1"
        End If

        On Error Resume Next
        'loop add columns
        For j = 0 To Me.DataGridView1.Columns.Count - 1
            ' Row 1 holds the column names. Excel cells are 1-based, so grid column j goes to
            ' sheet column j+1.
            xlSheet.Cells(1, j + 1) = Me.DataGridView1.Columns(j).Name
        Next j

        For i = 1 To Me.DataGridView1.RowCount
            ' Grid rows 1 to 65533 go to sheet rows 2 to 65534. Rows past that are skipped, and
            ' the loop still runs over them.
            If i < 65534 Then
                statusbar.Text = name & ", Export row " & CStr(i)
                For j = 0 To Me.DataGridView1.ColumnCount - 1
                    ' Database nulls become empty cells.
                    If Me.DataGridView1.Item(j, i - 1).Value Is System.DBNull.Value Then
                        xlSheet.Cells(i + 1, j + 1).Value = ""
                    Else
                        ' Every other value is converted with CStr and passed through takeOutChar
                        ' with vbLf and an empty string.
                        xlSheet.Cells(i + 1, j + 1).Value = takeOutChar(CStr(Me.DataGridView1.Item(j, i - 1).Value), vbLf, "")
                    End If
                Next j
            End If
        Next i

        On Error GoTo err_trap

        xlApp.DisplayAlerts = False


        ' Saves, closes and quits, so the Excel process started here does not stay open after a
        ' successful export.
        xlWb.Save()
        xlWb.Close(True)
        xlApp.Quit()

        xlSheet = Nothing
        xlWb = Nothing
        xlApp = Nothing

        statusbar.Text = name & ", Export Done"

        code = "Export to Excel DONE -" & name & "-" & filename
        logReport(code, report_name)
        ExportToExcel = True

        Cursor.Current = Cursors.Default
        Exit Function

' Logs the error and, with errors now ignored, quits the Excel instance this call started before
' returning False.
err_trap:
        Dim msg As String
        msg = Err.Description
        code = "Error when exporting to EXCEL:" & msg
        logReport(code, report_name)
        statusbar.Text = name & ", Export failed:" & msg
        On Error Resume Next
        If xlApp IsNot Nothing Then xlApp.Quit()
        xlApp = Nothing
        xlSheet = Nothing
        xlWb = Nothing
        ExportToExcel = False

        Cursor.Current = Cursors.Default


    End Function

End Class
