''' <summary>
''' Shows a help window of sample connection strings, one tab for each kind of data source. The
''' constructor fills the conns array with a title and an HTML body for each of twelve sources. It
''' then adds one tab page per entry and loads the first body into WebBrowser1. When the user picks
''' another tab, the change handler finds the entry whose title equals the tab caption and loads its
''' HTML into the same browser. The array is filled once and only read afterwards, so tab captions
''' must stay equal to the titles for the lookup to work.
''' </summary>
Public Class ConnHelp
    ''' <summary>
    ''' The upper bound 11 gives twelve slots, indices 0 to 11. Both loops run to UBound, so raising
    ''' this bound adds a slot that also gets a tab, and each new slot needs its title and text set
    ''' in the constructor.
    ''' </summary>
    Dim conns(11) As conn

    ''' <summary>
    ''' InitializeComponent must create TabControl and WebBrowser1 before they are used below, and
    ''' conns must be filled before the tabs are built from it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        'set form icon
        Me.Icon = Main.Icon

        'add connection types
        conns(0).title = "SQL Server"
        ' Each text is an HTML fragment with an h3 heading per access method such as ODBC or OLE
        ' DB, a bold label per variant, then the sample string. The parts the user must replace
        ' are wrapped in red font tags, and variants are separated by pairs of br tags.
        conns(0).text = "<h3>ODBC</h3><b>Standard Security:</b><br>Driver={SQL Server};Server=<font color='#FF0000'>serverName</font>;Database=<font color='#FF0000'>dbName</font>;Uid=<font color='#FF0000'>userName</font>;Pwd=<font color='#FF0000'>password</font>; <br><br><b>Trusted connection:</b><br>Driver={SQL Server};Server=<font color='#FF0000'>serverName</font>;Database=<font color='#FF0000'>dbName</font>;Trusted_Connection=yes; <br><br><h3>OLE DB, OleDbConnection (.NET) </h3><b>Standard Security:</b><br>Provider=sqloledb;Data Source=<font color='#FF0000'>serverName</font>;Initial Catalog=<font color='#FF0000'>dbName</font>;User Id=<font color='#FF0000'>userName</font>;Password=<font color='#FF0000'>password</font>; <br><br><b>Trusted Connection:</b><br>Provider=sqloledb;Data Source=<font color='#FF0000'>serverName</font>;Initial Catalog=<font color='#FF0000'>dbName</font>;Integrated Security=SSPI; "
        ' Titles become both the tab captions and the lookup key in the selection handler, so each
        ' title should be unique. With duplicates, the handler ends up showing the last matching
        ' entry.
        conns(1).title = "Oracle"
        conns(1).text = "<h3>ODBC</h3><b>Standard:</b><br>Driver={Microsoft ODBC for Oracle};Server=<font color='#FF0000'>serverName</font>;Uid=<font color='#FF0000'>userName</font>;Pwd=<font color='#FF0000'>password</font>;<br><br><h3>OLE DB</h3><b>Standard security (Microsoft Driver):</b><br>Provider=msdaora;Data Source=<font color='#FF0000'>dbName</font>;User Id=<font color='#FF0000'>userName</font>;Password=<font color='#FF0000'>password</font>; <br><br><b>Standard security (Oracle Driver):</b><br>Provider=OraOLEDB.Oracle;Data Source=<font color='#FF0000'>dbName</font>;User Id=<font color='#FF0000'>userName</font>;Password=<font color='#FF0000'>password</font>; <br><br><b>Trusted security:</b><br>Provider=OraOLEDB.Oracle;Data Source=<font color='#FF0000'>dbName</font>;OSAuthent=1; "
        conns(2).title = "DB2"
        conns(2).text = "<h3>ODBC</h3><b>Standard:</b><br>driver={IBM DB2 ODBC DRIVER};Database=<font color='#FF0000'>dbName</font>;hostname=<font color='#FF0000'>serverName</font>;port=<font color='#FF0000'>PortNum</font>;protocol=TCPIP; uid=<font color='#FF0000'>userName</font>; pwd=<font color='#FF0000'>password</font> "
        conns(3).title = "Excel"
        conns(3).text = "<h3>ODBC</h3><b>Standard:</b><br>Driver={Microsoft Excel Driver (*.xls)};DriverId=790;Dbq=<font color='#FF0000'>C:\FilePath.xls</font>;DefaultDir=<font color='#FF0000'>C:\FolderPath</font>; <br><br><h3>OLE DB</h3><b>Standard:</b><br>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<font color='#FF0000'>C:\FilePath.xls</font>; Extended Properties=''Excel 8.0;HDR=Yes; IMEX=1"
        conns(4).title = "Access"
        conns(4).text = "<h3>ODBC</h3><b>Standard Security:</b><br>Driver={Microsoft Access Driver (*.mdb)};Dbq=<font color='#FF0000'>C:\FilePath.mdb</font>;Uid=Admin;Pwd=; <br><br><b>Exclusive:</b><br>Driver={Microsoft Access Driver (*.mdb)};Dbq=<font color='#FF0000'>C:\FilePath.mdb</font>;Exclusive=1;Uid=admin;Pwd=;  <br><br><h3>OLE DB</h3><b>Standard Security:</b><br>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<font color='#FF0000'>C:\FilePath.mdb</font>;User Id=admin;Password=;  <br><br><b>With Password:</b><br>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<font color='#FF0000'>C:\FilePath.mdb</font>;Jet OLEDB:Database Password=<font color='#FF0000'>Password</font>;  "
        conns(5).title = "Text"
        conns(5).text = "<h3>ODBC</h3><b>Standard:</b><br>Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=<font color='#FF0000'>C:\FolderPath\</font>;Extensions=asc,csv,tab,txt; <br><br><h3>OLE DB</h3><b>Standard:</b><br>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<font color='#FF0000'>C:\FolderPath\</font>;Extended Properties=''text;HDR=Yes;FMT=Delimited"
        conns(6).title = "Informix"
        conns(6).text = "<h3>ODBC</h3><b>Informix 3.30::</b><br>Driver={INFORMIX 3.30 32 BIT};Host=<font color='#FF0000'>hostName</font>;Server=<font color='#FF0000'>serverName</font>;Service=<font color='#FF0000'>serviceName</font>;Protocol=olsoctcp;Database=<font color='#FF0000'>dbName</font>;UID=<font color='#FF0000'>userName</font>;PWD=<font color='#FF0000'>password</font><br><br><b>Informix-CLI 2.5:</b><br>Driver={Informix-CLI 2.5 (32 Bit)};Server=<font color='#FF0000'>serverName</font>;Database=<font color='#FF0000'>dbName</font>;Uid=<font color='#FF0000'>userName</font>;Pwd=<font color='#FF0000'>password</font>  <br><br><h3>OLE DB</h3><b>Standard:</b><br>Provider=Ifxoledbc.2;password=<font color='#FF0000'>password</font>;User ID=<font color='#FF0000'>userName</font>;Data Source=<font color='#FF0000'>dbName</font>@<font color='#FF0000'>serverName</font>;Persist Security Info=true "
        conns(7).title = "MySQL"
        conns(7).text = "<h3>ODBC</h3><b>MyODBC 3.51 Local database:</b><br>Driver={mySQL};Server=localhost;Option=16834;Database=<font color='#FF0000'>dbName</font>; <br><br><b>MyODBC 3.51 Remote database:</b><br>DRIVER={MySQL ODBC 3.51 Driver};SERVER=<font color='#FF0000'>ServerName</font>;PORT=3306;DATABASE=<font color='#FF0000'>dbName</font>; USER=<font color='#FF0000'>userName</font>;PASSWORD=<font color='#FF0000'>Password</font>;OPTION=3 <br><br><h3>OLE DB</h3><b>Standard:</b><br>Provider=MySQLProv;Data Source=<font color='#FF0000'>dbName</font>;User Id=<font color='#FF0000'>userName</font>;Password=<font color='#FF0000'>password</font>; "
        conns(8).title = "PostgreSQL"
        conns(8).text = "<h3>PostgreSQL Driver</h3><b>Standard:</b><br>DRIVER={PostgreSQL};SERVER=<font color='#FF0000'>IP_Address</font>;port=<font color='#FF0000'>5432</font>;DATABASE=<font color='#FF0000'>dbName</font>;UID=<font color='#FF0000'>userName</font>;PWD=<font color='#FF0000'>password</font>; "
        conns(9).title = "Paradox"
        conns(9).text = "<h3>ODBC</h3><b>5.x:</b><br>Driver={Microsoft Paradox Driver (*.db )};DriverID=538;Fil=Paradox 5.X;DefaultDir=<font color='#FF0000'>C:\FolderPath\</font>;Dbq=<font color='#FF0000'>C:\FolderPath\</font>;CollatingSequence=ASCII<br><br><b>7.x:</b><br>Provider=MSDASQL.1;Persist Security Info=False;Mode=Read;Extended Properties='DSN=Paradox;DBQ=<font color='#FF0000'>C:\FilePath</font>;DefaultDir=<font color='#FF0000'>C:\FilePath</font>;DriverId=538;FIL=Paradox 7.X;MaxBufferSize=2048;PageTimeout=600;';Initial Catalog=<font color='#FF0000'>C:\FilePath</font>  <br><br><h3>OLE DB</h3><b>Standard:</b><br>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<font color='#FF0000'>C:\FilePath</font>;Extended Properties=Paradox 5.x; "
        conns(10).title = "Visual FoxPro"
        conns(10).text = "<h3>ODBC</h3><b>Database Container:</b><br>Driver={Microsoft Visual FoxPro Driver};SourceType=DBC;SourceDB=<font color='#FF0000'>C:\foxpro_db_path.dbc</font>;Exclusive=No;NULL=NO;Collate=Machine;BACKGROUNDFETCH=NO;DELETED=NO<br><br><b>Free Table Directory</b><br>Driver={Microsoft Visual FoxPro Driver};SourceType=DBF;SourceDB=<font color='#FF0000'>C:\FoxPro_Folder</font>;Exclusive=No;Collate=Machine;NULL=NO;DELETED=NO;BACKGROUNDFETCH=NO <br><br><h3>OLE DB</h3><b>Database Container::</b><br>Provider=vfpoledb.1;Data Source=<font color='#FF0000'>C:\FolderPath\MyDbContainer.dbc</font>;Collating Sequence=machine <br><br><b>Free Table Directory</b><br>Provider=vfpoledb.1;Data Source=<font color='#FF0000'>C:\FolderPath\</font>;Collating Sequence=general "
        conns(11).title = "Sybase"
        conns(11).text = "<h3>ODBC</h3><b>Standard:</b><br>Driver={SYBASE ASE ODBC Driver};Srvr=<font color='#FF0000'>serverName</font>;Uid=<font color='#FF0000'>userName</font>;Pwd=<font color='#FF0000'>password</font>"

        'add the tabs to the control
        TabControl.TabPages.Clear()
        Dim i As Integer
        ' UBound(conns) is 11 here, so the loop adds twelve tabs in array order, and tab index i
        ' lines up with conns(i).
        For i = 0 To UBound(conns)
            ' This Add overload takes the key first and the caption second. Each tab's Name is set
            ' to the HTML body and its visible Text to the title, which is what the handler
            ' compares.
            TabControl.TabPages.Add(conns(i).text, conns(i).title)
        Next

        'set to first tab
        TabControl.SelectedIndex = 0
        ' Setting SelectedIndex to 0 when it is already 0 raises no change event, so the first
        ' entry's HTML is loaded here directly.
        WebBrowser1.DocumentText = conns(0).text

    End Sub

    ''' <summary>
    ''' Rather than indexing conns by SelectedIndex, this scans for the entry whose title matches
    ''' the selected tab's caption. For example, selecting the tab captioned "Oracle" matches
    ''' conns(1) and loads its HTML.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged
        Dim i As Integer
        For i = 0 To UBound(conns)
            ' The loop does not stop at the first match, so every entry is compared. With unique
            ' titles, exactly one assignment happens; if none matches, the browser keeps the
            ' previous page.
            If conns(i).title = TabControl.TabPages(TabControl.SelectedIndex).Text Then
                ' Assigning DocumentText replaces the whole page shown in WebBrowser1 with this
                ' fragment.
                WebBrowser1.DocumentText = conns(i).text
            End If
        Next
    End Sub

End Class
