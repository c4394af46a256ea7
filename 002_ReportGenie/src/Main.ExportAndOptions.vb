' Writes the rows of DataGridView1 to a file as an XML Spreadsheet worksheet, as delimited text or
' as an HTML table, and loads the application settings into the options controls. The three export
' functions follow the same steps. They ask for a file name through SaveFileDialog1 when none is
' given, derive the directory part and optionally delete the old file. They then write a header
' row from the column names and one row per grid row, show progress in statusbar and log the
' outcome through logReport under report_name. Without overwrite, each export adds a new block to
' the existing file, so several grids can share one file. resetOptions fills blank or too-short
' settings with defaults, makes sure the config and log files exist, and then copies the settings
' into the text boxes and mail radio buttons.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports PureComponents.NicePanel.fw11




Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Xml Spreadsheet"
    ''' <summary>
    ''' Returns True once the file is flushed and closed. It returns False when the dialog is
    ''' cancelled, when the path has no directory part, or when an error reaches ErrHandle.
    ''' </summary>
    Private Function ExportToXMLSpreadsheet(ByVal filename As String, ByVal name As String, ByVal overwrite As Boolean, ByVal report_name As String) As Boolean
        On Error GoTo ErrHandle
        Dim xheader As String
        Dim position As Integer
        Dim column As Integer
        Dim filecontent As String
        Dim xfooter As String
        Dim mypath As Object
        Dim err_description As String
        xheader = "<?xml version=""1.0""?><Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:o=""urn:schemas-microsoft-com:office:office"" xmlns:x=""urn:schemas-microsoft-com:office:excel"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:html=""http://www.w3.org/TR/REC-html40"">"
        ' The footer closes the Table and Worksheet opened by this call and also the Workbook, so
        ' the file is a complete workbook after every call.
        xfooter = "</Table></Worksheet></Workbook>"
        ' An empty filename makes the export interactive; cancelling the dialog leaves FileName
        ' empty, which ends the export with False.
        If Len(filename) = 0 Then
            SaveFileDialog1.Filter = "XML Spreadsheet File|*.xls"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            filename = SaveFileDialog1.FileName
            If Len(filename) = 0 Then
                Return False
            End If
        End If
        On Error GoTo ErrHandle
        mypath = filename
        ' Drops characters from the end until a backslash is found, leaving the directory with its
        ' trailing backslash. For example, "C:\out\r.xls" gives "C:\out\", while "r.xls" gives an
        ' empty mypath, and the function returns False.
        position = Len(mypath)
        While position >= 1
            If Mid(mypath, position, 1) <> "\" Then
                mypath = Mid(mypath, 1, Len(mypath) - 1)
            Else
                Exit While
            End If
            position = position - 1
        End While
        statusbar.Text = name + ", Export Start"
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' From here until the next On Error GoTo, a failing statement is passed over and the
        ' export carries on.
        On Error Resume Next
        'check if directory or file exists
        If mypath = "" Or filename = "" Then
            Return False
        End If
        ' Deleting first means the next branch starts a fresh workbook from xheader instead of
        ' extending the old one.
        If overwrite Then
            If File.Exists(filename) Then
                Kill(filename)
            End If
        End If
        If File.Exists(filename) Then
            Dim r_file As StreamReader = New StreamReader(filename)
            filecontent = r_file.ReadToEnd
            r_file.Close()
            ' Keeps everything before "</Workbook>", so the new worksheet is added inside the
            ' existing workbook after its last "</Worksheet>". This assumes the file is one this
            ' function wrote and that it contains that closing tag.
            filecontent = Mid(filecontent, 1, InStr(filecontent, "</Workbook>") - 1)
        Else
            filecontent = xheader
        End If

        On Error Resume Next
        ' The file is rewritten, not appended, because filecontent already holds the earlier
        ' worksheets.
        Dim w_file As StreamWriter = New StreamWriter(filename, False)
        w_file.WriteLine(filecontent)
        ' The worksheet name is at most the first 31 characters of name. Names and values are
        ' escaped, so an ampersand, less-than sign or quote stays text.
        w_file.WriteLine("<Worksheet ss:Name='" + Net.WebUtility.HtmlEncode(Mid(name, 1, 31)) + "'><Table>")
        'Create header for spreadsheet
        w_file.WriteLine("<Row>")
        For column = 0 To DataGridView1.Columns.Count - 1
            w_file.WriteLine("<Cell><Data ss:Type='String'>" + Net.WebUtility.HtmlEncode(DataGridView1.Columns(column).Name) + "</Data></Cell>")
        Next
        w_file.WriteLine("</Row>")
        ' Output data for each line
        Dim icount As Integer
        ' icount counts from 1 for the status bar text, while the grid row index is icount - 1.
        For icount = 1 To DataGridView1.RowCount
            w_file.WriteLine("<Row>")
            statusbar.Text = name + ", Export row " + CStr(icount)
            For column = 0 To DataGridView1.ColumnCount - 1
                ' Every cell is typed String, so numbers and dates arrive as text. DBNull becomes
                ' an empty string cell.
                If DataGridView1(column, icount - 1).Value Is DBNull.Value Then
                    w_file.WriteLine("<Cell><Data ss:Type='String'></Data></Cell>")
                Else
                    ' Each value goes through takeOutChar with vbLf and an empty string, and is
                    ' then escaped.
                    w_file.WriteLine("<Cell><Data ss:Type='String'>" + Net.WebUtility.HtmlEncode(takeOutChar(CStr(DataGridView1(column, icount - 1).Value), vbLf, "")) + "</Data></Cell>")
                End If
            Next
            w_file.WriteLine("</Row>")
        Next
        w_file.WriteLine(xfooter)
        ' Only Flush and Close can reach ErrHandle; errors while writing rows were skipped under
        ' Resume Next.
        On Error GoTo ErrHandle
        w_file.Flush()
        w_file.Close()
        statusbar.Text = name + ", Export Done"
        logReport("Export to XML Spreadsheet DONE -" + name + "-" + filename, report_name)
        ExportToXMLSpreadsheet = True
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Function
' Logs and shows Err.Description, then restores the cursor and returns False.
ErrHandle:
        err_description = Err.Description
        logReport("Error when exporting toXML Spreadsheet:" + err_description, report_name)
        statusbar.Text = name + ", Export failed:" + err_description
        On Error Resume Next
        ExportToXMLSpreadsheet = False
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Function
#End Region
#Region "Text"
    ''' <summary>
    ''' delimited is written after every header name and every value, including the last one. With
    ''' columns Id and Name and ",", the header line is "Id,Name,".
    ''' </summary>
    Private Function ExportToText(ByVal filename As String, ByVal delimited As String, ByVal name As String, ByVal overwrite As Boolean, ByVal report_name As String) As Boolean
        On Error GoTo ErrHandle
        If Len(filename) = 0 Then
            SaveFileDialog1.Filter = "Text File|*.txt"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            filename = SaveFileDialog1.FileName
            If Len(filename) = 0 Then
                Return False
            End If
        End If
        Dim column As Integer
        On Error GoTo ErrHandle
        Dim position As Integer
        Dim mypath As Object
        mypath = filename
        position = Len(mypath)
        While position >= 1
            If Mid(mypath, position, 1) <> "\" Then
                mypath = Mid(mypath, 1, Len(mypath) - 1)
            Else
                Exit While
            End If
            position = position - 1
        End While
        statusbar.Text = name + ", Export Start"
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        On Error Resume Next
        'Check if directories and files exists before obviously
        If mypath = "" Or filename = "" Then
            Return False
        End If
        If overwrite Then
            If File.Exists(filename) Then
                Kill(filename)
            End If
        End If
        On Error Resume Next
        ' Opened in append mode, so without overwrite this block follows whatever the file already
        ' holds.
        Dim w_file As StreamWriter = New StreamWriter(filename, True)
        ' Each block starts with name on its own line, then the header line, then one line per
        ' row.
        w_file.Write(name)
        w_file.WriteLine()
        For column = 0 To DataGridView1.Columns.Count - 1
            w_file.Write(DataGridView1.Columns(column).Name + delimited)
        Next
        w_file.WriteLine()
        Dim icount As Integer
        For icount = 1 To DataGridView1.RowCount
            statusbar.Text = name + ", Export row " + CStr(icount)
            For column = 0 To DataGridView1.ColumnCount - 1
                If DataGridView1(column, icount - 1).Value Is DBNull.Value Then
                    ' DBNull is written as a space plus the delimiter, so the later columns keep
                    ' their positions.
                    w_file.Write(" " + delimited)
                Else
                    w_file.Write(takeOutChar(CStr(DataGridView1(column, icount - 1).Value), vbLf, "") + delimited)
                End If
            Next
            w_file.WriteLine()
        Next
        ' The blank line separates this block from the next one appended to the same file.
        w_file.WriteLine()
        On Error GoTo ErrHandle
        w_file.Flush()
        w_file.Close()
        statusbar.Text = name + ", Export Done"
        logReport("Export to Text DONE -" + name + "-" + filename, report_name)
        ExportToText = True
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Function
ErrHandle:
        Dim err_description As String
        err_description = Err.Description
        logReport("Error when exporting to Text:" + err_description, report_name)
        statusbar.Text = name + ", Export failed:" + err_description
        On Error Resume Next
        ExportToText = False
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Function
#End Region
#Region "Html"
    ''' <summary>
    ''' Writes an HTML fragment with no html or body element, so repeated exports can append further
    ''' tables to the same file. The title cell always spans two columns, whatever the column count.
    ''' </summary>
    Private Function ExportToHTML(ByVal filename As String, ByVal name As String, ByVal overwrite As Boolean, ByVal report_name As String) As Boolean
        On Error GoTo ErrHandle
        If Len(filename) = 0 Then
            SaveFileDialog1.Filter = "HTML File|*.html;*.htm"
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.ShowDialog()
            filename = SaveFileDialog1.FileName
            If Len(filename) = 0 Then
                Return False
            End If
        End If
        Dim column As Integer
        On Error GoTo ErrHandle
        Dim position As Integer
        Dim mypath As Object
        mypath = filename
        position = Len(mypath)
        While position >= 1
            If Mid(mypath, position, 1) <> "\" Then
                mypath = Mid(mypath, 1, Len(mypath) - 1)
            Else
                Exit While
            End If
            position = position - 1
        End While
        statusbar.Text = name + ", Export Start"
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        On Error Resume Next
        'Check if directories and files exists before obviously
        If mypath = "" Or filename = "" Then
            Return False
        End If
        If overwrite Then
            If File.Exists(filename) Then
                Kill(filename)
            End If
        End If
        On Error Resume Next
        Dim w_file As StreamWriter = New StreamWriter(filename, True)
        ' The leading <br> puts space between tables when several are appended.
        w_file.Write("<br><table border='1'><tr><td colspan='2'>" + Net.WebUtility.HtmlEncode(name) + "</td></tr><tr>")
        For column = 0 To DataGridView1.Columns.Count - 1
            w_file.Write("<td>" + Net.WebUtility.HtmlEncode(DataGridView1.Columns(column).Name) + "</td>")
        Next
        w_file.Write("</tr>")
        w_file.WriteLine()
        Dim icount As Integer
        For icount = 1 To DataGridView1.RowCount
            statusbar.Text = name + ", Export row " + CStr(icount)
            w_file.Write("<tr>")
            For column = 0 To DataGridView1.ColumnCount - 1
                If DataGridView1(column, icount - 1).Value Is DBNull.Value Then
                    ' &nbsp; keeps an empty cell drawn with its border.
                    w_file.Write("<td>&nbsp;</td>")
                Else
                    w_file.Write("<td>" + Net.WebUtility.HtmlEncode(takeOutChar(CStr(DataGridView1(column, icount - 1).Value), vbLf, "")) + "</td>")
                End If
            Next
            w_file.Write("</tr>")
            w_file.WriteLine()
        Next
        w_file.Write("</table>")
        w_file.WriteLine()
        On Error GoTo ErrHandle
        w_file.Flush()
        w_file.Close()
        statusbar.Text = name + ", Export Done"
        logReport("Export to HTML DONE -" + name + "-" + filename, report_name)
        ExportToHTML = True
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Function
ErrHandle:
        Dim err_description As String
        err_description = Err.Description
        logReport("Error when exporting to HTML:" + err_description, report_name)
        statusbar.Text = name + ", Export failed:" + err_description
        On Error Resume Next
        ExportToHTML = False
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Function
#End Region
    ''' <summary>
    ''' Settings are checked in order, because later steps use the paths defaulted earlier. The
    ''' config path must be set before its existence check, and the log path before the log file is
    ''' created.
    ''' </summary>
    Public Function resetOptions() As Boolean
        ' A trimmed length of 3 or less counts as unset, so even a bare drive such as "C:\" is
        ' replaced by the default beside the executable.
        If Trim(My.Settings.configPath).Length <= 3 Then
            My.Settings.configPath = My.Application.Info.DirectoryPath + "\config.xml"
        End If
        ' The config file is created only when it is missing; an existing file is left as it is.
        If File.Exists(My.Settings.configPath) = False Then
            CreateInitConfigFile(My.Settings.configPath)
        End If
        If Trim(My.Settings.logPath).Length <= 3 Then
            My.Settings.logPath = My.Application.Info.DirectoryPath + "\genie.log"
        End If
        If Trim(My.Settings.reportPath).Length <= 3 Then
            My.Settings.reportPath = My.Application.Info.DirectoryPath + "\reports"
        End If
        ' Mail values of one character or less, including whitespace-only ones, are cleared to
        ' empty.
        If Trim(My.Settings.Mail_User).Length <= 1 Then
            My.Settings.Mail_User = ""
        End If
        If Trim(My.Settings.Mail_Password).Length <= 1 Then
            My.Settings.Mail_Password = ""
        End If
        If Trim(My.Settings.Mail_Server).Length <= 1 Then
            My.Settings.Mail_Server = ""
        End If
        If Trim(My.Settings.Mail_SMTP_From).Length <= 1 Then
            My.Settings.Mail_SMTP_From = ""
        End If
        If Trim(My.Settings.Mail_SMTP_Port).Length <= 1 Then
            My.Settings.Mail_SMTP_Port = ""
        End If
        ' The comparison is case-sensitive, so "SMTP" or "Exchange" is reset to "exchange".
        ' Afterwards Mail_Setting is always one of the two accepted values.
        If Trim(My.Settings.Mail_Setting).Length <= 1 Or (My.Settings.Mail_Setting <> "exchange" And My.Settings.Mail_Setting <> "smtp") Then
            My.Settings.Mail_Setting = "exchange"
        End If
        ' Creates the log file at the resolved path with a single blank line when it does not
        ' exist yet.
        If File.Exists(My.Settings.logPath) = False Then
            Dim objWriter As StreamWriter = New StreamWriter(My.Settings.logPath, False)
            objWriter.WriteLine()
            objWriter.Flush()
            objWriter.Close()
        End If
        registered = True
        PanelRegister.Visible = False
        ' txtRegister is cleared before being rebuilt, so calling this method again does not
        ' repeat the text.
        txtRegister.Text = ""
        If registered = False Then
            txtRegister.Text = "Thank you for using Report Genie. The trial version allows full use of this software for 15 days after the first usage. To continue usage after its expiration, you need to get a license. Both licenses and online documentation could be obtained from the web site." + vbCrLf + vbCrLf
        End If
        txtRegister.Text = txtRegister.Text + "Report Genie is a personal tool I use daily. It does only one thing. It allows you to define a report, which could containt one or more SQL statement. Each SQL statements could have its own connection string setting. When running the report mannually or by Windows Scheduled Task, it will save the output into a EXCEL spreadsheet, with one worksheet for each SQL statement, and email the file to the desired receipents. " + vbCrLf + vbCrLf
        txtRegister.Text = txtRegister.Text + "Report Genie is tested to work on Windows XP and Office 2003 (In particular, Excel 2003 or above) with Microsoft .Net Framework. For emails, Exchange or SMTP Server is required. "
        txtRegister.Text = txtRegister.Text + "If you want to report any bug or suggest features, please email issues to info@reporttool.example for support" + vbCrLf + vbCrLf

        ' Copies the settings into the controls only; nothing in this method writes the controls
        ' back to My.Settings.
        txtLogPath.Text = My.Settings.logPath
        txtReportPath.Text = My.Settings.reportPath
        txtConfigPath.Text = My.Settings.configPath
        txtMailPassword.Text = My.Settings.Mail_Password
        txtMailUser.Text = My.Settings.Mail_User
        txtMailServer.Text = My.Settings.Mail_Server
        txtSMTPPort.Text = My.Settings.Mail_SMTP_Port
        txtSMTPFrom.Text = My.Settings.Mail_SMTP_From

        ' Any value other than "exchange" selects the SMTP button, which after the check above
        ' means only "smtp".
        If My.Settings.Mail_Setting = "exchange" Then
            RbMailSettingExchange.Checked = True
        Else
            RbMailSettingSMTP.Checked = True
        End If

    End Function

End Class 'Main
