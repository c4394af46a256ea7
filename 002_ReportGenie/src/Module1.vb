Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' The program's configuration (connections, and reports with their SQL statements), the plain XML
''' file that holds it, the tree that shows it, the log, and the small text helpers the forms use.
''' </summary>
Public Module Module1

    ''' <summary>connectionType values keyed by connection name.</summary>
    Public connections As New Hashtable
    ''' <summary>reportType values keyed by report name; each report's sqls holds its sqlType
    ''' values keyed by statement name, or is Nothing while it has none.</summary>
    Public reports As New Hashtable

    Public registered As Boolean
    Public expired As Boolean
    Public notifyExpired As Boolean

    ''' <summary>The key that encrypted connection strings are kept under in the file.</summary>
    Private Const ConnectionKey As String = "ReportGenie connection"

    ''' <summary>Reads the configuration file into connections and reports and shows it.</summary>
    Public Sub LoadConfig(ByVal tree As TreeView, ByVal path As String)
        connections.Clear()
        reports.Clear()
        Dim doc As New XmlDocument
        doc.Load(path)
        For Each node As XmlElement In doc.SelectNodes("/configuration/connections/connection")
            Dim connection As New connectionType
            connection.name = node.GetAttribute("name")
            connection.driver = node.GetAttribute("driver")
            connection.encrypted = node.GetAttribute("encrypted") = "True"
            connection.str = If(connection.encrypted, DecryptString128Bit(node.InnerText, ConnectionKey), node.InnerText)
            connection.ID = "connection " & (connections.Count + 1) & "," & connection.name
            connections.Add(connection.name, connection)
        Next
        For Each node As XmlElement In doc.SelectNodes("/configuration/reports/report")
            Dim report As New reportType
            report.name = node.GetAttribute("name")
            report.emails = node.GetAttribute("emails")
            report.subject = node.GetAttribute("subject")
            report.format = node.GetAttribute("format")
            report.emailOption = node.GetAttribute("emailOption")
            report.appendFileName = node.GetAttribute("appendFileName")
            report.appendSubject = node.GetAttribute("appendSubject")
            report.active = node.GetAttribute("active") = "True"
            report.ID = "report " & (reports.Count + 1) & "," & report.name
            For Each sqlNode As XmlElement In node.SelectNodes("sql")
                Dim sql As New sqlType
                sql.name = sqlNode.GetAttribute("name")
                sql.connection = sqlNode.GetAttribute("connection")
                sql.active = sqlNode.GetAttribute("active") = "True"
                sql.sql = sqlNode.InnerText
                If report.sqls Is Nothing Then report.sqls = New Hashtable
                sql.ID = "sql " & (report.sqls.Count + 1) & "," & report.name & "," & sql.name
                report.sqls.Add(sql.name, sql)
            Next
            reports.Add(report.name, report)
        Next
        displaytree(tree)
    End Sub

    ''' <summary>Shows the configuration: the nodes "configuration", "connections" and "reports",
    ''' each entry under its node with its ID as Name and its name as Text.</summary>
    Public Sub displaytree(ByVal tree As TreeView)
        tree.BeginUpdate()
        tree.Nodes.Clear()
        tree.Nodes.Add("configuration", "Configuration")
        Dim connectionNodes As TreeNode = tree.Nodes.Add("connections", "Connections")
        Dim reportNodes As TreeNode = tree.Nodes.Add("reports", "Reports")
        For Each connection As connectionType In connections.Values
            connectionNodes.Nodes.Add(connection.ID, connection.name)
        Next
        For Each report As reportType In reports.Values
            Dim reportNode As TreeNode = reportNodes.Nodes.Add(report.ID, report.name)
            If report.sqls IsNot Nothing Then
                For Each sql As sqlType In report.sqls.Values
                    reportNode.Nodes.Add(sql.ID, sql.name)
                Next
            End If
        Next
        tree.ExpandAll()
        tree.EndUpdate()
    End Sub

    ''' <summary>Writes connections and reports to the configuration file.</summary>
    Public Sub saveConfigFile(ByVal path As String)
        writeConfig(path, connections, reports)
    End Sub

    ''' <summary>Writes an empty configuration file.</summary>
    Public Sub CreateInitConfigFile(ByVal path As String)
        writeConfig(path, New Hashtable, New Hashtable)
    End Sub

    Private Sub writeConfig(ByVal path As String, ByVal connectionTable As Hashtable, ByVal reportTable As Hashtable)
        Dim settings As New XmlWriterSettings With {.Indent = True}
        Using w As XmlWriter = XmlWriter.Create(path, settings)
            w.WriteStartElement("configuration")
            w.WriteStartElement("connections")
            For Each connection As connectionType In connectionTable.Values
                w.WriteStartElement("connection")
                w.WriteAttributeString("name", connection.name)
                w.WriteAttributeString("driver", connection.driver)
                w.WriteAttributeString("encrypted", connection.encrypted.ToString)
                w.WriteString(If(connection.encrypted, EncryptString128Bit(connection.str, ConnectionKey), connection.str))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteStartElement("reports")
            For Each report As reportType In reportTable.Values
                w.WriteStartElement("report")
                w.WriteAttributeString("name", report.name)
                w.WriteAttributeString("emails", report.emails)
                w.WriteAttributeString("subject", report.subject)
                w.WriteAttributeString("format", report.format)
                w.WriteAttributeString("emailOption", report.emailOption)
                w.WriteAttributeString("appendFileName", report.appendFileName)
                w.WriteAttributeString("appendSubject", report.appendSubject)
                w.WriteAttributeString("active", report.active.ToString)
                If report.sqls IsNot Nothing Then
                    For Each sql As sqlType In report.sqls.Values
                        w.WriteStartElement("sql")
                        w.WriteAttributeString("name", sql.name)
                        w.WriteAttributeString("connection", sql.connection)
                        w.WriteAttributeString("active", sql.active.ToString)
                        w.WriteString(sql.sql)
                        w.WriteEndElement()
                    Next
                End If
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
    End Sub

    ''' <summary>Appends a line with the date and time, the report's name and the text to the
    ''' log file.</summary>
    Public Sub logReport(ByVal text As String, ByVal report_name As String)
        File.AppendAllText(My.Settings.logPath, Format(Now, "dd-MM-yyyy HH:mm:ss") & vbTab & report_name & vbTab & text & vbCrLf)
    End Sub

    ''' <summary>True for the names that the tree keeps for its own nodes.</summary>
    Public Function keyword(ByVal text As String) As Boolean
        Select Case LCase(Trim(text))
            Case "configuration", "connections", "reports"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>False when the text holds a double or a single quote.</summary>
    Public Function validChar(ByVal text As String) As Boolean
        Return InStr(text, """") = 0 And InStr(text, "'") = 0
    End Function

    Public Function takeOutChar(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
        Return Replace(text, find, replacement)
    End Function

    Public Function GetFileContents(ByVal path As String) As String
        Return File.ReadAllText(path)
    End Function

    ''' <summary>Encrypts the text with a 128-bit key made from the key text; the result is Base64.</summary>
    Public Function EncryptString128Bit(ByVal text As String, ByVal key As String) As String
        Using aes As Rijndael = cipher(key)
            Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(aes.CreateEncryptor.TransformFinalBlock(plain, 0, plain.Length))
        End Using
    End Function

    Private Function DecryptString128Bit(ByVal text As String, ByVal key As String) As String
        Using aes As Rijndael = cipher(key)
            Dim encrypted As Byte() = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(aes.CreateDecryptor.TransformFinalBlock(encrypted, 0, encrypted.Length))
        End Using
    End Function

    Private Function cipher(ByVal key As String) As Rijndael
        Dim aes As Rijndael = Rijndael.Create
        aes.KeySize = 128
        aes.Key = MD5.Create.ComputeHash(Encoding.UTF8.GetBytes(key))
        aes.IV = aes.Key
        Return aes
    End Function

End Module

''' <summary>Orders tree nodes by their text.</summary>
Public Class TextSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return String.Compare(CType(x, TreeNode).Text, CType(y, TreeNode).Text)
    End Function
End Class

''' <summary>Orders tree nodes by their name, the order that the IDs give.</summary>
Public Class NameSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return String.Compare(CType(x, TreeNode).Name, CType(y, TreeNode).Name)
    End Function
End Class
