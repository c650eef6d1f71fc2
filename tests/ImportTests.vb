Imports myGTOOL

''' <summary>Each import job run from the main window, as a user runs it, on the test databases.</summary>
Public Class ImportTests
    Implements IDisposable
    ''' <summary>
    ''' The fixture folder beside the test assembly; Run joins each job's relative path onto it.
    ''' </summary>
    Private ReadOnly Data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Private ReadOnly Form As New MainForm
    ' Closes the message boxes that a job shows, so that the run goes on.
    Private ReadOnly BoxCloser As New Timer With {.Interval = 200}

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so every test starts
    ''' from emptied tables and a fresh form.
    ''' </summary>
    Public Sub New()
        ' OpenDB fills the shared StructM, StructY and AssId that the form's jobs read, so the
        ' jobs write to the test databases under assessee 1, the ASSID the assertions expect.
        OpenDB("Server=localhost;Database=gstmaster_test;User ID=gst;Password=gst", "Server=localhost;Database=gstyear_test;User ID=gst;Password=gst", 1)
        For Each Table As String In {"PARTYMASTER", "TDSMASTER", "GRETURN", "ONLINEMAST", "IMSSUM", "IMSDET"}
            MDBTool.DBQuery(StructM.Con, "DELETE FROM " & Table, True)
        Next
        ' The status job also writes the year database's GRETURN, so that table is cleared too.
        MDBTool.DBQuery(StructY.Con, "DELETE FROM GRETURN", True)
        AddHandler BoxCloser.Tick, Sub()
                                       ' The main form is spared. ToArray copies the list first
                                       ' because closing a box changes Application.OpenForms while
                                       ' it is being enumerated.
                                       For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F IsNot Form).ToArray
                                           Box.Close()
                                       Next
                                   End Sub
        BoxCloser.Start()
        Form.Show()
        Form.TxtYear.Text = "2024"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        BoxCloser.Stop()
        Form.Close()
        StructM.Con.Close()
        StructY.Con.Close()
    End Sub

    Private Sub Run(ByVal Button As Button, ByVal Path As String, Optional ByVal CMonth As Integer = 1)
        Form.TxtPath.Text = IO.Path.Combine(Data, Path)
        Form.NumMonth.Value = CMonth
        ' PerformClick runs the same handler a user's click runs; the month defaults to 1, which
        ' the assertions read as January.
        Button.PerformClick()
    End Sub

    Private Function Value(ByVal Sql As String) As String
        ' With IsNum False, no row or NULL comes back as "". CONCAT_WS skips NULLs, so a stored ''
        ' still shows as an empty field, as in "1|Pending|".
        Return MDBTool.GetValue(StructM.Con, Sql, False).ToString
    End Function

    <Fact>
    Public Sub TDS_SavesEachDeducteeWithItsParty()
        Run(Form.BtnTDS, "gstr7_tds.json")
        Assert.Contains(": 2 Number of TDS", Form.xPrgLbl.Text)
        Assert.Equal("January|2024|I|27AAACA1234A1Z5|Alpha Traders|Maharashtra|27|100000|2000|0|0|0", Value("SELECT CONCAT_WS('|',CMONTHSTR,CYEAR,SUPPLYTYPE,PGSTIN,PNAME,PSTATE,PSTATECODE,NETVAL,TIGST,TCGST,TSGST,ISAMEND) FROM TDSMASTER WHERE TABID=1"))
        ' Both deductees come from one file. State code 07 is stored as 7 and named Delhi, and the
        ' apostrophe in the name is kept.
        Assert.Equal("S|07BBBCB5678B1Z2|Beta's Works|Delhi|7|50000.5|0|500.13|500.13", Value("SELECT CONCAT_WS('|',SUPPLYTYPE,PGSTIN,PNAME,PSTATE,PSTATECODE,NETVAL,TIGST,TCGST,TSGST) FROM TDSMASTER WHERE TABID=2"))
        ' Each TDS row's PARTYID points at the SUPPLIER party that has the same GSTIN.
        Assert.Equal("2", Value("SELECT COUNT(*) FROM TDSMASTER T JOIN PARTYMASTER P ON P.TABID=T.PARTYID AND P.GSTIN=T.PGSTIN AND P.PTYPE='SUPPLIER'"))
        ' Without the optional progress bars and labels.
        Assert.Equal(2, SaveGSTR7_TDS(IO.Path.Combine(Data, "gstr7_tds.json"), 2, "2024"))
    End Sub

    <Fact>
    Public Sub TDS_AmendmentAddsRowsAndDeleteReplacesTheMonth()
        Run(Form.BtnTDS, "gstr7_tds.json")
        ' Month 2 gets its own two rows with ISAMEND 0. The amendment run for month 1, with delete
        ' off, adds two rows with ISAMEND 1, which gives "0,0,1,1|0,0".
        Run(Form.BtnTDS, "gstr7_tds.json", 2)
        Form.xDelFlag.Checked = False
        Form.xIsAmend.Checked = True
        Run(Form.BtnTDS, "gstr7_tds.json")
        Assert.Equal("0,0,1,1|0,0", Value("SELECT CONCAT((SELECT GROUP_CONCAT(ISAMEND ORDER BY ISAMEND) FROM TDSMASTER WHERE CMONTH=1),'|',(SELECT GROUP_CONCAT(ISAMEND) FROM TDSMASTER WHERE CMONTH=2))"))
        ' No duplicate parties are created, because GetPartyDet finds an existing PTYPE and GSTIN
        ' pair before it inserts.
        Assert.Equal("2", Value("SELECT COUNT(*) FROM PARTYMASTER"))
        Form.xDelFlag.Checked = True
        Run(Form.BtnTDS, "gstr7_tds.json")
        ' With delete on, all four month 1 rows are cleared, amendments included, and two are
        ' saved again; with month 2's two rows that makes 4.
        Assert.Equal("4", Value("SELECT COUNT(*) FROM TDSMASTER"))
    End Sub

    <Fact>
    Public Sub Status_FiledOrPendingInBothDatabases()
        Run(Form.BtnStatus, "gstr7_status.json")
        For Each Table As String In {"GRETURN", "gstyear_test.GRETURN"}
            ' D7 is the filing date 05-01-2024 as yyyyMMdd, while D7STR keeps the portal's text.
            Assert.Equal("1|1|1|1|M|Filed|AA270124000001X|20240105|05-01-2024", Value("SELECT CONCAT_WS('|',COUNT(*),ASSID,CMONTH,ASSTYPE,RETFLAG,GRETSTATUS7,ARN7,D7,D7STR) FROM " & Table))
        Next
        Dim Pending As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(Pending, "{""data"":{""status"":""NF""}}")
        ' A second run for the same month replaces the row, so the count stays 1 in both tables.
        ' Status NF is recorded as Pending with an empty ARN.
        Run(Form.BtnStatus, Pending)
        For Each Table As String In {"GRETURN", "gstyear_test.GRETURN"}
            Assert.Equal("1|Pending|", Value("SELECT CONCAT_WS('|',COUNT(*),GRETSTATUS7,ARN7) FROM " & Table))
        Next
    End Sub

    <Fact>
    Public Sub Summary_SavesTotalsPayableAndPaid()
        Run(Form.BtnSummary, "gstr7_summary.json")
        Assert.Contains(": 3 Number of Summary", Form.xPrgLbl.Text)
        Assert.Equal("1|11|TDS Summary|January|2000|500.13|150000.5|2|100|5000|1|Alpha Dept|AA270124000002Y|20240210", Value("SELECT CONCAT_WS('|',ASSID,LEDGERFLAG,DESCR,CMONTHSTR,IGST,SGST,CESS,IGSTC,IGSTA,CESSA,TOTALA,CDTYPE,REFNO,REPORTDATE) FROM ONLINEMAST WHERE TABID=1"))
        Assert.Equal("Tax payable|2100|2100|500|1|501|0|20240210", Value("SELECT CONCAT_WS('|',DESCR,IGST,TOTALCP,IGSTBAL,CGSTBAL,LIABPAIDPRC,IGSTA,DEPOSITDATE) FROM ONLINEMAST WHERE TABID=2"))
        ' The deposit date is kept both as text and as yyyyMMdd: 11-02-2024 gives 20240211.
        Assert.Equal("Tax Paid by Cash|0|500|1|501|11-02-2024|20240211", Value("SELECT CONCAT_WS('|',DESCR,IGST,IGSTA,CGSTA,TOTALA,DEPOSITDATESTR,DEPOSITDATE) FROM ONLINEMAST WHERE TABID=3"))
        ' A summary whose status is 0 saves none and keeps the month's rows.
        Dim NoData As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(NoData, IO.File.ReadAllText(IO.Path.Combine(Data, "gstr7_summary.json")).Replace("""status"":1", """status"":0"))
        Run(Form.BtnSummary, NoData)
        Assert.Contains(": 0 Number of Summary", Form.xPrgLbl.Text)
        Assert.Equal("3", Value("SELECT COUNT(*) FROM ONLINEMAST"))
    End Sub

    <Fact>
    Public Sub MissingDataFile_LeavesTheTablesAlone()
        Run(Form.BtnTDS, "gstr7_tds.json")
        Run(Form.BtnSummary, "gstr7_summary.json")
        ' A missing file makes each job save nothing and delete nothing, so the counts stay at 2
        ' TDS rows, 3 summary rows and no GRETURN row.
        For Each Button In {Form.BtnTDS, Form.BtnSummary, Form.BtnStatus}
            Run(Button, "missing.json")
        Next
        Assert.Contains(": 0 Number of Summary", Form.xPrgLbl.Text)
        Assert.Equal("2|3|0", Value("SELECT CONCAT_WS('|',(SELECT COUNT(*) FROM TDSMASTER),(SELECT COUNT(*) FROM ONLINEMAST),(SELECT COUNT(*) FROM GRETURN))"))
    End Sub

    <Fact>
    Public Sub IMS_SavesSummaryAndDetailsAndUpdatesThemOnReimport()
        Run(Form.BtnIMS, "ims")
        Assert.Contains("imported", Form.xPrgLbl.Text)
        Run(Form.BtnIMS, "ims")
        ' Two summary rows after two imports show that a reimport replaces rows rather than
        ' appending them. TOTACTION equals the sum of the other counts: 2+3+1+4 = 10 and 1+0+0+0 =
        ' 1.
        Assert.Equal("1|b2b|B2B - Invoices|2|3|1|4|10,2|b2bcn|B2B - Credit Notes|1|0|0|0|1", Value("SELECT GROUP_CONCAT(CONCAT_WS('|',TABID,HEADTYPE,HEADSTR,NOACTION,ACCEPTED,REJECTED,PENDING,TOTACTION) ORDER BY TABID) FROM IMSSUM WHERE IMSFLAG='IMS'"))
        ' MASTID ties each detail to the IMSSUM row of the same head type. POSCD 27 and 07 read as
        ' Maharashtra and Delhi, and IDATE is also saved as INVDATE in yyyyMMdd.
        Assert.Equal("1|b2b|IMS|INV-1|05-01-2024|20240105|27|Maharashtra|1000|N|N,2|b2bcn|IMS|CN-1|06-01-2024|20240106|07|Delhi|100|A|A", Value("SELECT GROUP_CONCAT(CONCAT_WS('|',MASTID,HEADTYPE,IMSFLAG,INUM,IDATE,INVDATE,POSCD,POS,TXVAL,T1,IACTION) ORDER BY TABID) FROM IMSDET"))
    End Sub

    <Fact>
    Public Sub IMS_RefusesIncompleteFilesAndSkipsABadRecord()
        Run(Form.BtnIMS, "ims")
        Dim Text As String = IO.File.ReadAllText(IO.Path.Combine(Data, "ims", "b2b.json"))
        Dim Summary As String = IO.File.ReadAllText(IO.Path.Combine(Data, "ims", "summary.json"))
        ' An empty summary, or b2b, b2bcn and b2bdn all empty together, makes the import return
        ' False, as the form's message says.
        Assert.False(ImportIMSJson("", Text, Text, Text, Text, Text, Text, Text, Text))
        Assert.False(ImportIMSJson(Summary, "", Text, "", Text, "", Text, Text, Text))
        ' A summary without its data is refused before the last import is touched.
        Assert.False(ImportIMSJson("{}", Text, "", "", "", "", "", "", ""))
        ' The refused calls left the first import's two summary rows and its details in place.
        Assert.Equal("2|IMS,IMS", Value("SELECT CONCAT_WS('|',(SELECT COUNT(*) FROM IMSSUM),(SELECT GROUP_CONCAT(IMSFLAG) FROM IMSDET))"))
        Assert.False(ImportIMSJson("{""data"":{""all_oth"":{""b2b"":{}}}}", Text, "", "", "", "", "", "", ""))
        ' A record that lacks its fields is skipped, and the next one is saved.
        Assert.True(ImportIMSJson(Summary, Text.Replace("[{", "[{},{").Replace("INV-1", "INV-2"), "", "", "", "", "", "", ""))
        Assert.Equal("INV-2", Value("SELECT INUM FROM IMSDET WHERE TABID=3"))
    End Sub
End Class
