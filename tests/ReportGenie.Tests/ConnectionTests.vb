''' <summary>The connection tab: new, edit and rename, delete, test, encrypted.</summary>
Public Class ConnectionTests
    Inherits Fixture

    ''' <summary>
    ''' Fills in the connection tab's fields for a new connection but does not save them, so each
    ''' caller decides whether to click save or test. The driver is always set to ODBC here.
    ''' </summary>
    Private Sub NewConnection(ByVal name As String, ByVal str As String, Optional ByVal encrypted As Boolean = False)
        Show(form.TabConnection)
        form.bntNewConnection.PerformClick()
        form.txtConnName.Text = name
        form.cboConnDriver.Text = "ODBC"
        form.txtConnStr.Text = str
        form.chkConnEncrypted.Checked = encrypted
    End Sub

    ''' <summary>
    ''' Closes the main window and opens it again, so that Open reads the configuration file afresh.
    ''' DoEvents lets the close finish before Open takes the form from My.Forms.
    ''' </summary>
    Private Sub Restart()
        form.Close()
        Application.DoEvents()
        Open()
    End Sub

    <Fact>
    Public Sub NewConnectionIsSavedAndThereAfterARestart()
        Open()
        NewConnection("Sales DB", Database())
        ' Answering returns the text of every dialog that appeared, so an empty list means the
        ' save raised no message box at all.
        Assert.Empty(Answering(Sub() form.bntSaveConn.PerformClick()))
        Assert.Equal({"Sales DB"}, Children("connections"))
        Assert.Contains("Sales DB", File.ReadAllText(ConfigPath))
        Restart()
        Assert.Equal({"Sales DB"}, Children("connections"))
        ' After the restart, the connection string read back must equal the one typed, character
        ' for character.
        Assert.Equal(Database(), CType(connections("Sales DB"), connectionType).str)
    End Sub

    <Fact>
    Public Sub ConnectionMistakesShowTheirMessagesAndSaveNothing()
        ' Adds a second connection, "Spare", so the last case has an existing connection that can
        ' be renamed onto "Sales DB".
        Open(SalesConfig().Replace("</connections>", "<connection name=""Spare"" driver=""ODBC"" encrypted=""False"">Driver={SQLite3};Database=spare.db</connection></connections>"))
        ' The final assertion compares against this snapshot, so none of the rejected saves may
        ' touch the file.
        Dim before As String = File.ReadAllText(ConfigPath)
        ' Copied exactly as the program words it, missing space and repeated phrase included,
        ' because the comparison is exact.
        Dim invalid As String = "The name or subject is either too short or contains invalid character.Double and single quotes are not supported are not supported."
        ' Each row holds a name, a connection string and the one message expected. The cases are
        ' the reserved name "reports", quotes in the name, the too-short string "abc" with a valid
        ' name, and a duplicate of an existing name.
        For Each mistake As String() In {
                New String() {"reports", Database(), "The name entered is reserved, please choose another name"},
                New String() {"Sales ""DB""", Database(), invalid},
                New String() {"Short", "abc", invalid},
                New String() {"Sales DB", Database(), "The name is already used. please choose another name"}}
            NewConnection(mistake(0), mistake(1))
            Assert.Equal({mistake(2)}, Answering(Sub() form.bntSaveConn.PerformClick()))
        Next
        ' Renaming an existing connection must hit the same duplicate check as adding a new one.
        ClickNode("connections", "Spare")
        form.txtConnName.Text = "Sales DB"
        Assert.Equal({"The name is already used. please choose another name"}, Answering(Sub() form.bntSaveConn.PerformClick()))
        Assert.Equal({"Sales DB", "Spare"}, Children("connections"))
        Assert.Equal(before, File.ReadAllText(ConfigPath))
    End Sub

    <Fact>
    Public Sub RenamingAConnectionRenamesItInEveryStatement()
        ' Adds a report "Empty" that has no statements, so the rename also has to pass over a
        ' report with nothing to change.
        Open(SalesConfig().Replace("</reports>", "<report name=""Empty"" format=""EXCEL"" active=""True"" /></reports>"))
        ClickNode("connections", "Sales DB")
        form.txtConnName.Text = "Main DB"
        Answering(Sub() form.bntSaveConn.PerformClick())
        Assert.Equal({"Main DB"}, Children("connections"))
        Dim sales As reportType = CType(reports("Sales"), reportType)
        ' Every statement of "Sales" (Totals and Notes) must now name "Main DB".
        Assert.All(sales.sqls.Values.Cast(Of sqlType), Sub(sql) Assert.Equal("Main DB", sql.connection))
        Assert.DoesNotContain("connection=""Sales DB""", File.ReadAllText(ConfigPath))
    End Sub

    <Fact>
    Public Sub DeleteIsRefusedWhileAStatementUsesTheConnection()
        Open(SalesConfig().Replace("</connections>", "<connection name=""Spare"" driver=""ODBC"" encrypted=""False"">Driver={SQLite3};Database=spare.db</connection></connections>"))
        ClickNode("connections", "Sales DB")
        ' Totals and Notes both use "Sales DB", so delete shows this one refusal and no
        ' confirmation.
        Assert.Equal({"There are reports and SQL statements that are using this connection string, Please remove them first."}, Answering(Sub() form.bntDeleteConn.PerformClick()))
        ClickNode("connections", "Spare")
        ' "Yes" answers the confirmation. "Spare" is used by no statement, so it goes.
        Assert.Equal({"Are you sure you want to remove connection [Spare] ?"}, Answering(Sub() form.bntDeleteConn.PerformClick(), "Yes"))
        Assert.Equal({"Sales DB"}, Children("connections"))
    End Sub

    <Fact>
    Public Sub TestSaysWhetherTheStringConnects()
        Open()
        NewConnection("Sales DB", Database())
        ' The test button works on the unsaved fields.
        Assert.Equal({"Testing Run finished successfully."}, Answering(Sub() form.btnConnTest.PerformClick()))
        ' The database file sits in a folder that does not exist, so the connection cannot be
        ' opened and the test reports an SQL error.
        form.txtConnStr.Text = "Driver={SQLite3};Database=" & Path.Combine(work, "missing", "none.db")
        Assert.StartsWith("SQL Error: ", Answering(Sub() form.btnConnTest.PerformClick()).Single)
        form.cboConnDriver.Text = "OLE DB"
        Assert.StartsWith("SQL Error: ", Answering(Sub() form.btnConnTest.PerformClick()).Single)
    End Sub

    <Fact>
    Public Sub AnEncryptedStringIsMaskedStoredEncryptedAndStillWorks()
        Open()
        NewConnection("Secret DB", Database(), encrypted:=True)
        Answering(Sub() form.bntSaveConn.PerformClick())
        ' The database's file name must not appear in plain text in the saved configuration.
        Assert.DoesNotContain("sales.db", File.ReadAllText(ConfigPath))
        Restart()
        ClickNode("connections", "Secret DB")
        ' After the restart, the box masks the string with '*' and the checkbox is locked, yet
        ' Text holds the decrypted string, equal to the original, and that string still connects.
        Assert.Equal("*"c, form.txtConnStr.PasswordChar)
        Assert.False(form.chkConnEncrypted.Enabled)
        Assert.Equal(Database(), form.txtConnStr.Text)
        Assert.Equal({"Testing Run finished successfully."}, Answering(Sub() form.btnConnTest.PerformClick()))
    End Sub
End Class
