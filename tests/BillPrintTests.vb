Imports System.IO
Imports System.Net
Imports Fennoren.Web.Help
Imports Xunit

''' <summary>The bill print page as it is served (start.sh, run by test.sh with tests/testdata.sql loaded), and the rules it rests on.</summary>
Public Class BillPrintTests

    ''' <summary>
    ''' Every request asks for store 901, so each page test rests on that store's rows in the loaded
    ''' data; Query adds the bill date, series, number and mode.
    ''' </summary>
    Private Shared Function ShowBill(ByVal Query As String) As String
        Using Client As New WebClient
            Return Client.DownloadString("http://127.0.0.1:8080/shopaid/ShowWSPrintNew.aspx?StoreCode=901&" & Query)
        End Using
    End Function

    <Fact>
    Public Sub ShowsTheBillAsAnInvoice()
        ' The page is expected to show this file's text; the Finally removes it even when the
        ' request throws, so no later run finds it left over.
        Dim Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "ZalterixPrintRTF")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "WSPrint1.txt"), "Goods once sold will not be taken back.")
        Dim Html As String
        Try
            Html = ShowBill("BillDate=2026-12-01&BillSeries=WS&BillNumber=17&Mode=Credit")
        Finally
            File.Delete(Path.Combine(Folder, "WSPrint1.txt"))
        End Try
        ' Worked figures: 1973.79 rounds to the grand total 1974.00, so the round off is 0.21, and
        ' 1974 gives the words; the viewer HTML-encodes text, hence &#39;, and turns line feeds
        ' into breaks.
        For Each Expected In {"<div>Fennoren Knits</div>", "12 Mill Road<br/>Gandhi Nagar<br/>Tiruppur - 641601",
                              "M/s. Sri Murugan Textiles<br/>5 Bazaar Street", "<td>INVOICE</td>", "<td>WS/17</td>", "<td>01/12/2026</td>",
                              "<td>1</td><td>6109</td><td>A100</td><td>RN</td><td></td><td>5/3</td>", "<td>120/150</td>", "<td>1050.00</td>",
                              "<td>B200</td><td>Boy&#39;s</td>", "<td>10</td>", "<td>1852.50</td>", "<td>1879.80</td>", "<td>1973.79</td>",
                              "<td>Round Off</td><td>0.21</td>", "<td>Grand Total</td><td>1974.00</td>", "Rupees One Thousand Nine Hundred Seventy Four Only",
                              "Goods once sold will not be taken back.", "window.print()"}
            Assert.Contains(Expected, Html)
        Next
        ' The viewer writes a watermark div only where the report's watermark has text, so a valid
        ' bill has none.
        Assert.DoesNotContain("watermark", Html)
    End Sub

    <Fact>
    Public Sub ShowsAnInvalidSalesReturnInRedWithTheStoresWatermark()
        Dim Html = ShowBill("BillDate=2026-12-03&BillSeries=SR&BillNumber=4&Mode=Cash")
        Assert.Contains("<td>SALES RETURN</td>", Html)
        ' The style attribute appears only when the report's ForeColor is set, and
        ' ColorTranslator.ToHtml writes Color.Red by its name.
        Assert.Contains("<div class=""report"" style=""color:Red"">", Html)
        Assert.Contains(">CANCELLED</div>", Html)
    End Sub

    <Fact>
    Public Sub ShowsTheErrorForABillThatIsNotThere()
        Dim Html = ShowBill("BillDate=2026-12-03&BillSeries=SR&BillNumber=99&Mode=Cash")
        ' A bill that is not there yields only the error label: neither the report div nor the
        ' print button is rendered.
        Assert.Contains("<span id=""lblErrorMsg"" class=""error"">Root element is missing.Error Check : 3</span>", Html)
        Assert.DoesNotContain("window.print()", Html)
        Assert.DoesNotContain("class=""report""", Html)
    End Sub

    <Fact>
    Public Sub ReleasesTheDatabaseConnectionsOfEachPrint()
        Dim Connections = Function()
                              Using Con = Helper.GetConnection(), Cmd = Con.CreateCommand()
                                  Con.Open()
                                  Cmd.CommandText = "SELECT count(*) FROM pg_stat_activity WHERE datname = current_database()"
                                  Return CLng(Cmd.ExecuteScalar())
                              End Using
                          End Function
        Dim Before = Connections()
        For i = 1 To 5
            Assert.Contains("window.print()", ShowBill("BillDate=2026-12-01&BillSeries=WS&BillNumber=17&Mode=Credit"))
        Next
        ' Up to two extra sessions are allowed, for example idle pooled ones; five prints that
        ' each left a connection open would exceed the range.
        Assert.InRange(Connections() - Before, 0, 2)
    End Sub

    ''' <summary>
    ''' Trace of 1200001: Group takes 1200001 \ 100000 = 12 as Twelve Lakh and the remainder 1 as
    ''' One; 40 is Forty plus an empty Ones(0) that Trim drops, and 0 needs its own case.
    ''' </summary>
    <Theory>
    <InlineData(0, "Rupees Zero Only")>
    <InlineData(13, "Rupees Thirteen Only")>
    <InlineData(40, "Rupees Forty Only")>
    <InlineData(305, "Rupees Three Hundred Five Only")>
    <InlineData(99999, "Rupees Ninety Nine Thousand Nine Hundred Ninety Nine Only")>
    <InlineData(1200001, "Rupees Twelve Lakh One Only")>
    <InlineData(2147483647, "Rupees Two Hundred Fourteen Crore Seventy Four Lakh Eighty Three Thousand Six Hundred Forty Seven Only")>
    Public Sub AmountInWordsGroupsInCroresLakhsAndThousands(ByVal Amount As Integer, ByVal Words As String)
        Assert.Equal(Words, Helper.AmountInWords(Amount))
    End Sub

    <Theory>
    <InlineData(0, "0", "1974")>
    <InlineData(3, "0.000", "1973.790")>
    Public Sub GetPrecision4FormatFncFormatsThatManyDecimals(ByVal Precision As Integer, ByVal Pattern As String, ByVal Formatted As String)
        Assert.Equal(Pattern, Helper.GetPrecision4FormatFnc(Precision))
        Assert.Equal(Formatted, Format(1973.79, Helper.GetPrecision4FormatFnc(Precision)))
    End Sub

    <Theory>
    <InlineData(901, "2")>
    <InlineData(902, Nothing)>
    Public Sub FindsTheStoresOptionByGroupAndIdAndByKey(ByVal StoreCode As Integer, ByVal Expected As String)
        Using Con = Helper.GetConnection()
            Con.Open()
            ' Store 901 holds the value 2 under group 2, id 49 and under key PricePrecision; for
            ' 902 no row matches and CStr of the empty scalar gives Nothing.
            Assert.Equal(Expected, Helper.GetOptionValue(2, 49, StoreCode, Con, Nothing))
            Assert.Equal(Expected, Helper.GetOptionValue4ParamKey("PricePrecision", StoreCode, Con, Nothing))
        End Using
    End Sub

    <Theory>
    <InlineData("902", "Nothing found for 902")>
    <InlineData("x", "invalid input syntax for type integer")>
    Public Sub GetResult4StoredProcedureSaysWhatWentWrong(ByVal StoreCode As String, ByVal Expected As String)
        ' The procedure's exceptions come back as text: a non-numeric store code fails in the
        ' database and its message is returned, not thrown.
        Assert.Contains(Expected, Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode))
    End Sub

End Class
