Imports System.Security.Cryptography
Imports System.IO
Imports System.Drawing
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.IO.Path
Imports Fennoren.Web.Help.Helper
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Imports Fennoren.Web.Util4WSPrint.WSPrintHelper
Imports DevExpress.XtraPrinting
Partial Public Class ShowWSPrintNew
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Connection shared by both methods: Page_Load obtains and opens it, CreatePrint reopens it if
    ''' needed and passes it to the helper queries, and Page_Load's Finally block closes it.
    ''' </summary>
    Dim Con As System.Data.Common.DbConnection
    Dim PrintType As String
    ''' <summary>
    ''' Holds the store's option (2, 49) read in Page_Load. CreatePrint declares locals with the
    ''' same names, so inside CreatePrint every Format call uses the pattern built from the
    ''' "PricePrecision" option, not these fields.
    ''' </summary>
    Dim PrecisionValue As String
    Dim PrecisionText As String
    ''' <summary>
    ''' Report instance built fresh on every CreatePrint call, filled with header text, totals and
    ''' the size grid, then handed to rptViewer.
    ''' </summary>
    Private RWSBillPrint As RWSBillPrint4Mirevio

    Private SR As IO.StringReader
    Private DS As DataSet

    Private HeaderXML As XmlDocument
    Private HeaderTotalXML As XmlDocument
    Private DetailDS As DataSet

    Private BillHeaderNode As Xml.XmlNode
    Private BillHeaderTotalNode As Xml.XmlNode

    ''' <summary>
    ''' Stage marker shown to the user on failure. New sets it to "1", and CreatePrint's catch
    ''' overwrites it with its own stage, so the message tells which step was running when the
    ''' exception occurred.
    ''' </summary>
    Dim ErrorCheck As String
    ''' <summary>
    ''' Presets the stage to "1" so a failure in Page_Load before CreatePrint runs still reports a
    ''' stage.
    ''' </summary>
    Sub New()

        ErrorCheck = "1"
    End Sub


    ''' <summary>
    ''' Reads the bill key from the query string, opens the shared connection, reads a precision
    ''' option and delegates all report building to CreatePrint. Any exception from either method is
    ''' caught here and turned into a visible error label with the stage marker. The report toolbars
    ''' are hidden in that case, and the connection is closed whatever the outcome.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim BillDate As String
        Dim FromBillDate As String
        Dim ToBillDate As String
        Dim IsConsolidate As Boolean
        Dim ConsolidationDate As String
        Dim BillSeries As String
        Dim BillNumber As String
        Dim Qritem As String
        Dim AssociateCode As String
        Dim StoreCode As Object
        Dim Mode As Object
        Try
            ' A missing query-string key yields Nothing. BillNumber and StoreCode are converted to
            ' Integer further down, so a non-numeric value throws InvalidCastException and ends in
            ' the catch block below.
            BillDate = Request.QueryString("BillDate")
            BillSeries = Request.QueryString("BillSeries")
            BillNumber = Request.QueryString("BillNumber")
            StoreCode = Request.QueryString("StoreCode")
            Mode = Request.QueryString("Mode")

            ' The connection comes from the helper. The state check that follows avoids calling
            ' Open on a connection that is already open, because DbConnection.Open throws
            ' InvalidOperationException in that case.
            Con = Fennoren.Web.Help.Helper.GetConnection

            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If
            ' StoreCode arrives as an Object string and is cast to Integer here. The option value
            ' is then turned into a format pattern by the helper.
            PrecisionValue = Fennoren.Web.Help.Helper.GetOptionValue(2, 49, CType(StoreCode, Integer), Con, Nothing)
            PrecisionText = Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(CType(PrecisionValue, Integer))

            ' CreatePrint uses Con directly, so the connection has to be assigned before this
            ' call. CreatePrint still repeats the open check itself.
            CreatePrint(BillDate, BillSeries, CType(BillNumber, Integer), StoreCode, Mode)
        Catch ex As Exception
            ' The stage text is appended without a separator, e.g. a NullReferenceException raised
            ' after CreatePrint set stage "4" shows the exception message followed directly by
            ' "Error Check : 4".
            lblErrorMsg.InnerText = ex.Message & "Error Check : " & ErrorCheck
            lblErrorMsg.Visible = True
            ' With the error label visible, both report toolbars are hidden so only the message
            ' remains on the page.
            rptToolbarBottom.Visible = False
            rptToolbarTop.Visible = False
        Finally
            ' Runs on success and on failure, closing the shared connection opened here or in
            ' CreatePrint.
            If Con.State <> ConnectionState.Closed Then
                Con.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Builds the whole bill. It fetches the header XML twice (header and header-total views) and
    ''' the detail XML, then loads store and customer details through stored procedures. Six
    ''' optional text files fill the fixed cells, and header attributes fill the caption, transport
    ''' and total cells. Detail lines are pivoted into a two-rows-per-product size grid bound to the
    ''' report. ErrorCk records the current stage, and the catch copies it to ErrorCheck before
    ''' rethrowing to Page_Load.
    ''' </summary>
    Sub CreatePrint(ByVal BillDate As String, ByVal BillSeries As String, ByVal BillNo As Integer, ByVal StoreCode As Object, ByVal Mode As Object)
        Dim sPrintInfo As New StringBuilder
        Dim sCustomerAddress As New StringBuilder
        Dim HXML As String
        Dim HTXML As String
        Dim DXML As String
        Dim HNode As XmlNode
        Dim HTNode As XmlNode
        Dim DiscAmt As Double
        ' Stage marker advanced as the method progresses; its last value before a failure is what
        ' the user sees.
        Dim ErrorCk As String = "1"
        Dim sr As StreamReader
        ' Starts at zero so SubTotal3 equals SubTotal2 when the header total has no
        ' TtlTNGSTAmount.
        Dim ItemVat As Double = 0
        Dim DTable As DataTable
        Dim soldbefore As String
        Dim TotalSoldBefore As Double
        Dim GHXML As XmlDocument
        Dim Precision As String
        Dim PrecisionText As String
        Dim PrecisionValue As String
        Dim ErrMsg As String
        Dim DSHead As DataSet
        Dim Ri As DataRow
        Dim Type1 As String
        Dim Type2 As String
        Dim strType() As String
        Dim Type3 As String
        Dim strType2() As String
        Dim Type4 As String
        Dim strType3() As String
        Dim sAddress As New StringBuilder
        Dim StoreNode As XmlNode
        Dim GBHXML As XmlDocument
        Dim CAddress As New StringBuilder
        Dim GSHXML As XmlDocument
        Dim GAAXML As XmlDocument
        Dim GMHXML As XmlDocument
        Dim GNXML As XmlDocument
        Dim GATXML As XmlDocument
        Dim ADXML As XmlDocument
        Dim RAXML As XmlDocument
        Dim FAXML As XmlDocument
        Dim Mobile As StringBuilder
        Dim Details As StringBuilder
        Dim BHXML As XmlDocument
        Dim BHTXML As XmlDocument
        Dim BFXML As XmlDocument
        Dim CNXML As XmlDocument
        Dim Adr3Xml As XmlDocument
        Dim QtyCell, AmountCell, SecondQty, SecondAmount As String
        Dim Sprod As String
        Dim QtyRow As DataRow
        Dim AmtRow As DataRow
        Dim AmtTbl As DataTable
        Dim size1, size2, size3, size4, size5 As Object
        Dim DownTotal1, DownTotal2, DownTotal3, DownTotal4, DownTotal5 As Double
        Dim Valpat1, ValPat2 As String
        Dim Sqty() As String
        Dim CQty As String
        Dim CAmt As String
        Dim Samt() As String
        Dim Lastqty, LastAmt As Double
        Dim QtyArr() As String
        Dim AmtArr() As String
        Dim ChapterNo, ChapterDesc, ArtCode, BarCode, ArtDesc, PurRate, VatPer, Qty, SLQty, Amt, SLAmt, SQty1, SQty2, SAmt1, SAmt2, TSQty, TSAmt As String
        Dim dtWSalesDetail As DataTable
        Dim Sl As Integer
        Dim DetEnt() As Object
        Dim Chap() As String
        Dim SizeRow As Integer
        Dim RowQ As Double
        Dim RowV As Object
        Dim sizedesc As String
        Dim RowA As Double
        Dim drAmtRows As DataRow()
        Dim row1 As DataRow
        Dim row2 As DataRow
        Dim sStorenode As XmlNode
        Dim deatlstr As String
        Dim ackText1 As String
        Dim ackText2 As String
        Dim ackText3 As String
        Dim ackText4 As String
        Dim ackText5 As String
        Dim ackText6 As String
        ' Sum of AccessableValue over all header rows; relies on the Double default of zero before
        ' the loop adds to it.
        Dim MRPVal As Double
        Dim AccessValue As Object
        ' Subtotal after discount, kept at zero when neither TtlMRPValue nor DiscountAmount has a
        ' value.
        Dim Total1 As Double = 0
        ' Sum of CenVAT over all header rows, starting from the Double default of zero.
        Dim VatTotal1 As Double
        ' Subtotal after excise. It stays zero if the CenVAT attribute exists but is empty,
        ' because neither branch below assigns it then.
        Dim Total2 As Double = 0
        Dim XSubtotal1 As Double
        Dim XSubtotal2 As Double
        Dim XSubtotal3 As Double
        Dim getAllDetails As String
        Dim dsWSaleDetail As DataSet
        Dim xmlAllDetails As System.Xml.XmlDocument
        Dim xmlAllDetailsHeader As XmlNode
        Dim xmlAllDetailsHeaderTotal As XmlNode
        Dim sqlQuery As String
        Dim SLNo As Integer
        Dim SrNo As String
        Dim ProductName As String
        Dim Style As String
        Dim quantity As Double
        Dim totalQuantity As Double
        Dim rate As Double
        Dim dtableWSPrint As DataTable
        Dim reader As System.IO.StringReader
        Dim readerh As System.IO.StringReader
        Dim dsAllheader As DataSet
        Dim dsAlldetail As DataSet

        Try
            ' Page_Load normally leaves the connection open, but the check keeps this method
            ' usable if it is called with a closed one.
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            ' Local precision pattern from the "PricePrecision" option. Every Format call in this
            ' method uses this pattern, not the one Page_Load computed.
            PrecisionValue = GetOptionValue4ParamKey("PricePrecision", CType(StoreCode, Integer), Con, Nothing)
            PrecisionText = GetPrecision4FormatFnc(CType(PrecisionValue, Integer))

            ' A new report object per call, so bindings added at the end never accumulate on an
            ' instance from an earlier call.
            RWSBillPrint = New RWSBillPrint4Mirevio
            ' Request parameters for the header query. "Mode" selects the header view and the
            ' third argument names the element expected back.
            Dim th As New Hashtable

            th.Add("BillDate", BillDate)
            th.Add("BSeries", BillSeries)
            th.Add("BNumber", BillNo)
            th.Add("SCode", StoreCode)
            th.Add("Mode", "Header")
            ' Bill header XML, expected to contain a BillInfo root with a BillHeader element;
            ' checked below.
            HXML = GetWSHeader4PrintNew(Con, th, "Header")
            ErrorCk = "2"
            ' A fresh Hashtable is needed for each request because Add throws ArgumentException
            ' when a key such as "BillDate" already exists.
            th = New Hashtable

            th.Add("BillDate", BillDate)
            th.Add("BSeries", BillSeries)
            th.Add("BNumber", BillNo)
            th.Add("SCode", StoreCode)
            th.Add("Mode", "HeaderTotal")
            ' Same key with Mode "HeaderTotal"; the result must contain BillInfo/BillHeaderTotal,
            ' which supplies the customer code, totals and transport fields.
            HTXML = GetWSHeader4PrintNew(Con, th, "BillHeaderTotal")
            ErrorCk = "2.1"
            th = New Hashtable
            th.Add("BillDate", BillDate)
            th.Add("BSeries", BillSeries)
            th.Add("BNumber", BillNo)
            th.Add("SCode", StoreCode)
            ' Detail lines for the bill; this request carries no Mode key.
            getAllDetails = GetWSalesDetail4Print(Con, th)
            ErrorCk = "3"
            ' The detail XML is parsed into a DataSet, and its first table becomes the source for
            ' the product grid loop. If the XML yields no table, Tables(0) throws and the print
            ' fails at stage "3".
            reader = New System.IO.StringReader(getAllDetails)
            dsWSaleDetail = New DataSet()
            dsWSaleDetail.ReadXml(reader)
            dsWSaleDetail.Tables(0).TableName = "Products"

            ' The header XML is also read as a DataSet so its rows can be summed for
            ' AccessableValue and CenVAT further down.
            readerh = New System.IO.StringReader(HXML)
            dsAllheader = New DataSet()
            dsAllheader.ReadXml(readerh)
            dsAllheader.Tables(0).TableName = "Header"

            ErrorCk = "4"
            ' When the header text lacks "<BillInfo>", BHXML stays Nothing and the
            ' SelectSingleNode call after it throws, which reports stage "4".
            If HXML.Contains("<BillInfo>") Then
                BHXML = New XmlDocument()
                BHXML.LoadXml(HXML)
            End If
            ' XPath returns the first BillHeader element or Nothing. Later attribute reads on
            ' HNode assume it was found.
            HNode = BHXML.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")
            ' Same guard for the header-total text. Without "<BillInfo>", HTNode cannot be
            ' resolved and the method fails at stage "4".
            If HTXML.Contains("<BillInfo>") Then
                BHTXML = New Xml.XmlDocument
                BHTXML.LoadXml(HTXML)
            End If
            HTNode = BHTXML.DocumentElement.SelectSingleNode("//BillInfo/BillHeaderTotal")

            ErrorCk = "5"
            ''Header Address details
            sqlQuery = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
            ' The stored-procedure helper returns either the store XML or other text. Anything
            ' without "<StoreDetails>" is raised as an exception whose message is that text
            ' followed by "-" and the procedure name.
            If sqlQuery.Contains("<StoreDetails>") Then
                xmlAllDetails = New System.Xml.XmlDocument
                xmlAllDetails.LoadXml(sqlQuery)
            Else
                Throw New ApplicationException(sqlQuery & "-" & "ssp_GetStoreDetails4PrintOut")
            End If
            ' First Store element. Every attribute read below uses this node, and most reads test
            ' for presence first.
            sStorenode = xmlAllDetails.SelectSingleNode("//StoreDetails/Store")

            ' Reading .Value requires the CityName attribute to exist; if it is missing the print
            ' aborts at stage "5".
            Dim CityName As String = sStorenode.Attributes("CityName").Value

            ' The brand name and Address1 are compared so that when they are equal the brand is
            ' printed once in its own cell and not repeated in the address block. If either
            ' attribute is missing, neither is printed.
            If sStorenode.Attributes("StoreBrandName") IsNot Nothing Then
                If sStorenode.Attributes("Address1") IsNot Nothing Then
                    If sStorenode.Attributes("StoreBrandName").Value = sStorenode.Attributes("Address1").Value Then
                        If sStorenode.Attributes("StoreBrandName").Value <> "" Then
                            RWSBillPrint.storebrandname.Text = sStorenode.Attributes("StoreBrandName").Value
                        End If
                    Else
                        If sStorenode.Attributes("StoreBrandName").Value <> "" Then
                            RWSBillPrint.storebrandname.Text = sStorenode.Attributes("StoreBrandName").Value
                        End If
                        ' Address1 opens the address block only when it differs from the brand
                        ' name.
                        If sStorenode.Attributes("Address1").Value <> "" Then
                            sAddress.Append(sStorenode.Attributes("Address1").Value)
                            sAddress.Append(vbNewLine)
                        End If
                    End If
                End If
            End If
            If sStorenode.Attributes("Address2") IsNot Nothing Then
                If sStorenode.Attributes("Address2").Value <> "" Then
                    sAddress.Append(sStorenode.Attributes("Address2").Value)
                    sAddress.Append(vbNewLine)
                End If
            End If
            ' Address3 is joined with the pincode when one exists, e.g. Address3 "Main Road" and
            ' Pincode "600001" become "Main Road - 600001".
            If sStorenode.Attributes("Address3") IsNot Nothing Then
                If sStorenode.Attributes("Address3").Value <> "" Then
                    If sStorenode.Attributes("Pincode") IsNot Nothing AndAlso sStorenode.Attributes("Pincode").Value <> "" Then
                        sAddress.Append(sStorenode.Attributes("Address3").Value & " - " & sStorenode.Attributes("Pincode").Value)
                        sAddress.Append(vbNewLine)
                    Else
                        sAddress.Append(sStorenode.Attributes("Address3").Value)
                        sAddress.Append(vbNewLine)
                    End If
                End If
            End If
            ' Land line and mobile share one line: "Ph.no : x Mobile : y".
            If sStorenode.Attributes("LandLine") IsNot Nothing Then
                If sStorenode.Attributes("LandLine").Value <> "" Then
                    sAddress.Append("Ph.no : " & sStorenode.Attributes("LandLine").Value)
                End If
            End If
            If sStorenode.Attributes("Mobile") IsNot Nothing Then
                If sStorenode.Attributes("Mobile").Value <> "" Then
                    sAddress.Append(" Mobile : " & sStorenode.Attributes("Mobile").Value)
                End If
            End If
            ' A fax number ends the phone line with a break. Without a fax, a break is added only
            ' when both land line and mobile are present. In any other case the Email text that
            ' follows continues on the same line.
            If sStorenode.Attributes("Fax") IsNot Nothing AndAlso sStorenode.Attributes("Fax").Value <> "" Then
                sAddress.Append(" Fax : " & sStorenode.Attributes("Fax").Value & vbNewLine)
            Else
                If sStorenode.Attributes("LandLine") IsNot Nothing Then
                    If sStorenode.Attributes("LandLine").Value <> "" Then
                        If sStorenode.Attributes("Mobile") IsNot Nothing Then
                            If sStorenode.Attributes("Mobile").Value <> "" Then
                                sAddress.Append(vbNewLine)
                            End If
                        End If

                    End If

                End If
            End If
            If sStorenode.Attributes("Email") IsNot Nothing Then
                If sStorenode.Attributes("Email").Value <> "" Then
                    sAddress.Append("Email : " & sStorenode.Attributes("Email").Value)
                End If
            End If
            ' Sets the store block once here; the assignment after the tax numbers replaces it
            ' with the longer text.
            RWSBillPrint.lblCurrentCustDetails1.Text = sAddress.ToString

            ' Tax numbers go on a new line only when an Email was printed, since the phone line
            ' may already have ended with a break. With both numbers the result reads "TIN
            ' No-x,CST-y".
            If sStorenode.Attributes("TINNumber") IsNot Nothing Then
                If sStorenode.Attributes("TINNumber").Value <> "" Then
                    If sStorenode.Attributes("CSTNumber") IsNot Nothing AndAlso sStorenode.Attributes("CSTNumber").Value <> "" Then
                        If sStorenode.Attributes("Email") IsNot Nothing Then
                            If sStorenode.Attributes("Email").Value <> "" Then
                                sAddress.Append(vbNewLine)
                            End If
                        End If
                        sAddress.Append("TIN No-" & sStorenode.Attributes("TINNumber").Value & ",")
                    Else
                        If sStorenode.Attributes("Email") IsNot Nothing Then
                            If sStorenode.Attributes("Email").Value <> "" Then
                                sAddress.Append(vbNewLine)
                            End If
                        End If
                        sAddress.Append("TIN No-" & sStorenode.Attributes("TINNumber").Value)
                    End If

                End If
            End If

            ' CST is appended whether or not a TIN exists; without a TIN it follows the previous
            ' text directly.
            If sStorenode.Attributes("CSTNumber") IsNot Nothing Then
                If sStorenode.Attributes("CSTNumber").Value <> "" Then
                    sAddress.Append("CST-" & sStorenode.Attributes("CSTNumber").Value)
                End If
            End If

            ' Final store block, now including the tax numbers.
            RWSBillPrint.lblCurrentCustDetails1.Text = sAddress.ToString


            ' Stage name reported if the customer lookup or anything up to the file reads fails.
            ErrorCk = "CustomerStoreDetail"
            ''Bill To Address details
            sqlQuery = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetCustomerDetails4PrintOut", HTNode.Attributes("CustomerCode").Value)
            If sqlQuery.Contains("<CustomerDetails>") Then
                xmlAllDetails = New System.Xml.XmlDocument
                xmlAllDetails.LoadXml(sqlQuery)
            Else
                Throw New ApplicationException(sqlQuery & "-" & "ssp_GetCustomerDetails4PrintOut")
            End If
            ' The variable is reused for the Customer element. From here on its attributes are
            ' customer fields, not store fields.
            sStorenode = xmlAllDetails.SelectSingleNode("//CustomerDetails/Customer")

            ' Same brand-versus-address rule as the store block: the name is prefixed "M/s. " and
            ' CAAddress1 is skipped when it repeats the name. Each part ends with vbCrLf.
            If sStorenode.Attributes("CustomerName") IsNot Nothing Then
                If sStorenode.Attributes("CAAddress1") IsNot Nothing Then
                    If sStorenode.Attributes("CustomerName").Value = sStorenode.Attributes("CAAddress1").Value Then
                        If sStorenode.Attributes("CustomerName").Value <> "" Then
                            sCustomerAddress.Append("M/s. " & sStorenode.Attributes("CustomerName").Value & vbCrLf)
                        End If
                    Else
                        If sStorenode.Attributes("CustomerName").Value <> "" Then
                            sCustomerAddress.Append("M/s. " & sStorenode.Attributes("CustomerName").Value & vbCrLf)
                        End If
                        If sStorenode.Attributes("CAAddress1").Value <> "" Then
                            sCustomerAddress.Append(sStorenode.Attributes("CAAddress1").Value & vbCrLf)
                        End If
                    End If
                End If
            End If

            If sStorenode.Attributes("CAAddress2") IsNot Nothing Then
                If sStorenode.Attributes("CAAddress2").Value <> "" Then
                    sCustomerAddress.Append(sStorenode.Attributes("CAAddress2").Value & "," & vbCrLf)
                End If
            End If

            If sStorenode.Attributes("CAAddress3") IsNot Nothing Then
                If sStorenode.Attributes("CAAddress3").Value <> "" Then
                    sCustomerAddress.Append(sStorenode.Attributes("CAAddress3").Value & "," & vbCrLf)
                End If
            End If


            ' The city is printed only together with a non-empty pincode, as "City - Pin.". In
            ' that case the CACityName attribute must exist or the read throws.
            If sStorenode.Attributes("CAPinCode") IsNot Nothing Then
                If sStorenode.Attributes("CAPinCode").Value <> "" Then
                    sCustomerAddress.Append(sStorenode.Attributes("CACityName").Value & " - " & sStorenode.Attributes("CAPinCode").Value & "." & vbCrLf)
                End If
            End If

            ' Phone, mobile, TIN and CST each get their own line when present and non-empty.
            If sStorenode.Attributes("CALandLine") IsNot Nothing Then
                If sStorenode.Attributes("CALandLine").Value <> "" Then
                    sCustomerAddress.Append("Phone : " & sStorenode.Attributes("CALandLine").Value & vbCrLf)
                End If
            End If
            If sStorenode.Attributes("CAMobile") IsNot Nothing Then
                If sStorenode.Attributes("CAMobile").Value <> "" Then
                    sCustomerAddress.Append("Mobile : " & sStorenode.Attributes("CAMobile").Value & vbCrLf)
                End If
            End If

            If sStorenode.Attributes("TINNumber") IsNot Nothing Then
                If sStorenode.Attributes("TINNumber").Value <> "" Then
                    sCustomerAddress.Append("Tin : " & sStorenode.Attributes("TINNumber").Value & vbCrLf)
                End If
            End If

            If sStorenode.Attributes("CSTNumber") IsNot Nothing Then
                If sStorenode.Attributes("CSTNumber").Value <> "" Then
                    sCustomerAddress.Append("CST : " & sStorenode.Attributes("CSTNumber").Value & vbCrLf)

                End If
            End If

            ' The customer block fills the report's supplier-address label.
            RWSBillPrint.lblSupplierAddress.Text = sCustomerAddress.ToString

            Dim PhysicalFileName1 As String
            Dim PhysicalFileName2 As String
            Dim PhysicalFileName3 As String
            Dim PhysicalFileName4 As String
            Dim PhysicalFileName5 As String
            Dim PhysicalFileName6 As String

            ' Six text files under the site root are mapped to physical paths; each one fills one
            ' fixed report cell.
            PhysicalFileName1 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint1.txt")
            PhysicalFileName2 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint2.txt")
            PhysicalFileName3 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint3.txt")
            PhysicalFileName4 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint4.txt")
            PhysicalFileName5 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint5.txt")
            PhysicalFileName6 = HttpContext.Current.Server.MapPath("/shopaid/ZalterixPrintRTF/WSPrint6.txt")
            ' A missing file blanks its cell. Otherwise the whole file content becomes the cell
            ' text, and the reader is closed before the variable is reused for the next file.
            If Not System.IO.File.Exists(PhysicalFileName1) Then
                RWSBillPrint.CellWSPrint1.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName1)
                RWSBillPrint.CellWSPrint1.Text = sr.ReadToEnd
                sr.Close()
            End If

            If Not System.IO.File.Exists(PhysicalFileName2) Then
                RWSBillPrint.CellWSPrint2.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName2)
                RWSBillPrint.CellWSPrint2.Text = sr.ReadToEnd
                sr.Close()
            End If

            If Not System.IO.File.Exists(PhysicalFileName3) Then
                RWSBillPrint.CellWSPrint3.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName3)
                RWSBillPrint.CellWSPrint3.Text = sr.ReadToEnd
                sr.Close()
            End If

            If Not System.IO.File.Exists(PhysicalFileName4) Then
                RWSBillPrint.CellWSPrint4.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName4)
                RWSBillPrint.CellWSPrint4.Text = sr.ReadToEnd
                sr.Close()
            End If

            If Not System.IO.File.Exists(PhysicalFileName5) Then
                RWSBillPrint.CellWSPrint5.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName5)
                RWSBillPrint.CellWSPrint5.Text = sr.ReadToEnd
                sr.Close()
            End If

            If Not System.IO.File.Exists(PhysicalFileName6) Then
                RWSBillPrint.CellWSPrint6.Text = ""
            Else
                sr = IO.File.OpenText(PhysicalFileName6)
                RWSBillPrint.CellWSPrint6.Text = sr.ReadToEnd
                sr.Close()
            End If
            ' Stage name reported if the validity check, watermark or header cells fail.
            ErrorCk = "TransactionValidity"
            ''trans valid
            If HTNode.Attributes("TransactionValidity").Value = 1 Then

                RWSBillPrint.ForeColor = Color.Red

                ' When option (1, 118) for the store equals 1, option (1, 119) supplies the
                ' watermark text. An empty text leaves the watermark unset.
                If (Fennoren.Web.Help.Helper.GetOptionValue(1, 118, StoreCode, Con, Nothing)) = 1 Then
                    Dim strDispValue = Fennoren.Web.Help.Helper.GetOptionValue(1, 119, StoreCode, Con, Nothing)
                    If strDispValue <> "" Then

                        ' The watermark is upper-cased, drawn diagonally behind the content with
                        ' transparency 2, in red.
                        RWSBillPrint.Watermark.Text = strDispValue.ToUpper

                        RWSBillPrint.Watermark.TextDirection = DevExpress.XtraPrinting.Drawing.DirectionMode.ForwardDiagonal

                        RWSBillPrint.Watermark.ShowBehind = True

                        RWSBillPrint.Watermark.TextTransparency = 2

                        RWSBillPrint.Watermark.ForeColor = Color.Red

                    End If ' otherwise do nothing
                End If

            End If


            ' Mode is the raw query-string Object. In VB, Nothing compares equal to "", so an
            ' absent or empty Mode leaves the designed bill-type text in place.
            If Mode <> "" Then
                RWSBillPrint.CellBillType.Text = Mode
            End If
            ErrorCk = "BillSeries"
            ' Invoice number is series and number joined by a slash, e.g. series "A" and number
            ' 125 give "A/125".
            RWSBillPrint.CellInvoiceNumber.Text = BillSeries & "/" & BillNo

            ' The printed date comes from the header-total node, not from the BillDate
            ' query-string value used for the lookups.
            RWSBillPrint.CellInvoiceDate.Text = HTNode.Attributes("BillDate").Value

            ' TransID "2" sets the "SALES RETURN" caption and any other non-empty value sets
            ' "INVOICE". An absent or empty TransID keeps the designed caption.
            If HTNode.Attributes.GetNamedItem("TransID") IsNot Nothing Then
                If HTNode.Attributes("TransID").Value <> "" Then
                    If HTNode.Attributes("TransID").Value = "2" Then

                        RWSBillPrint.cellInvoiceCaption.Text = "SALES RETURN"

                    Else

                        RWSBillPrint.cellInvoiceCaption.Text = "INVOICE"

                    End If

                End If
            End If


            ' Transport, LR, destination, document, bank and agent cells are filled only when
            ' their attribute exists and is non-empty; otherwise the designed text stays.
            If HTNode.Attributes.GetNamedItem("Transport") IsNot Nothing Then
                If HTNode.Attributes("Transport").Value <> "" Then
                    RWSBillPrint.CellTransport.Text = HTNode.Attributes("Transport").Value
                End If
            End If
            If HTNode.Attributes.GetNamedItem("LRNumber") IsNot Nothing Then
                If HTNode.Attributes("LRNumber").Value <> "" Then
                    RWSBillPrint.CellLRNo.Text = HTNode.Attributes("LRNumber").Value
                End If
            End If
            If HTNode.Attributes.GetNamedItem("LRDate") IsNot Nothing Then
                If HTNode.Attributes("LRDate").Value <> "" Then
                    RWSBillPrint.CellDate.Text = HTNode.Attributes("LRDate").Value
                End If
            End If
            If HTNode.Attributes.GetNamedItem("AreaName") IsNot Nothing Then
                If HTNode.Attributes("AreaName").Value <> "" Then
                    RWSBillPrint.CellDestination.Text = HTNode.Attributes("AreaName").Value
                End If
            End If
            If HTNode.Attributes.GetNamedItem("DocBy") IsNot Nothing Then
                If HTNode.Attributes("DocBy").Value <> "" Then
                    RWSBillPrint.CellDoc.Text = HTNode.Attributes("DocBy").Value
                End If
            End If
            If HTNode.Attributes.GetNamedItem("Bank") IsNot Nothing Then
                If HTNode.Attributes("Bank").Value <> "" Then
                    RWSBillPrint.CellBankPlace.Text = HTNode.Attributes("Bank").Value
                End If
            End If

            If HTNode.Attributes.GetNamedItem("AgentName") IsNot Nothing Then
                If HTNode.Attributes("AgentName").Value <> "" Then
                    RWSBillPrint.CellAgent.Text = HTNode.Attributes("AgentName").Value
                End If
            End If


            '**BillNo And Date, Amount paid

            RWSBillPrint.CellInvoiceDate.Text = HTNode.Attributes("BillDate").Value



            '**Amount, Paid
            RWSBillPrint.lblBillNo.Text = BillSeries & "/" & BillNo
            ' The MRP total is printed as delivered, without applying the precision pattern.
            If HTNode.Attributes.GetNamedItem("TtlMRPValue") IsNot Nothing Then
                If HTNode.Attributes("TtlMRPValue").Value <> "" Then
                    RWSBillPrint.CellMRPValue.Text = HTNode.Attributes("TtlMRPValue").Value
                End If
            End If
            ' Discount caption shows the percentage in brackets, e.g. "10" gives "Less Disc(10)".
            If HTNode.Attributes.GetNamedItem("DiscountPercentage") IsNot Nothing Then

                If HTNode.Attributes("DiscountPercentage").Value <> "" Then
                    RWSBillPrint.lblDiscountAmt.Text = "Less Disc" & "(" + HTNode.Attributes("DiscountPercentage").Value + ")"
                End If

            End If

            If HTNode.Attributes.GetNamedItem("DiscountAmount") IsNot Nothing Then
                If HTNode.Attributes("DiscountAmount").Value <> "" Then
                    RWSBillPrint.CellDiscountAmt.Text = HTNode.Attributes("DiscountAmount").Value
                End If
            End If
            ' SubTotal1 is MRP minus discount when both values are non-empty, e.g. 1000 - 100 =
            ' 900. If only one is non-empty, that value alone becomes the subtotal. Total1 stores
            ' the formatted text converted back to Double, so later sums start from the rounded
            ' figure.
            If HTNode.Attributes.GetNamedItem("TtlMRPValue") IsNot Nothing And HTNode.Attributes.GetNamedItem("DiscountAmount") IsNot Nothing Then
                If HTNode.Attributes.GetNamedItem("TtlMRPValue").Value <> "" And HTNode.Attributes("DiscountAmount").Value <> "" Then
                    RWSBillPrint.CellSubTotal1.Text = Format((CType(HTNode.Attributes("TtlMRPValue").Value, Double) - CType(HTNode.Attributes("DiscountAmount").Value, Double)), PrecisionText)
                    Total1 = CType(Format((CType(HTNode.Attributes("TtlMRPValue").Value, Double) - CType(HTNode.Attributes("DiscountAmount").Value, Double)), PrecisionText), Double)
                Else
                    If HTNode.Attributes.GetNamedItem("TtlMRPValue").Value <> "" Then
                        RWSBillPrint.CellSubTotal1.Text = Format(CType(HTNode.Attributes("TtlMRPValue").Value, Double), PrecisionText)
                        Total1 = CType(Format(CType(HTNode.Attributes("TtlMRPValue").Value, Double), PrecisionText), Double)
                    ElseIf HTNode.Attributes.GetNamedItem("DiscountAmount").Value <> "" Then
                        RWSBillPrint.CellSubTotal1.Text = Format(CType(HTNode.Attributes("DiscountAmount").Value, Double), PrecisionText)
                        Total1 = CType(Format(CType(HTNode.Attributes("DiscountAmount").Value, Double), PrecisionText), Double)

                    End If
                End If
            ElseIf HTNode.Attributes.GetNamedItem("TtlMRPValue") IsNot Nothing Then
                If HTNode.Attributes.GetNamedItem("TtlMRPValue").Value <> "" Then
                    RWSBillPrint.CellSubTotal1.Text = Format(CType(HTNode.Attributes("TtlMRPValue").Value, Double), PrecisionText)
                    Total1 = CType(Format(CType(HTNode.Attributes("TtlMRPValue").Value, Double), PrecisionText), Double)

                End If
            ElseIf HTNode.Attributes.GetNamedItem("DiscountAmount") IsNot Nothing Then
                If HTNode.Attributes.GetNamedItem("DiscountAmount").Value <> "" Then
                    RWSBillPrint.CellSubTotal1.Text = Format(CType(HTNode.Attributes("DiscountAmount").Value, Double), PrecisionText)
                    Total1 = CType(Format(CType(HTNode.Attributes("DiscountAmount").Value, Double), PrecisionText), Double)
                End If
            End If

            Dim Total As Double


            ' Caption line "MRP Value - Rs. x" built from the raw attribute text.
            If HTNode.Attributes.GetNamedItem("TtlMRPValue") IsNot Nothing Then
                If HTNode.Attributes("TtlMRPValue").Value <> "" Then
                    RWSBillPrint.CellMRPVal.Text = "MRP Value" & " - Rs. " & HTNode.Attributes("TtlMRPValue").Value
                End If
            End If
            ''(Access Text Here)
            For Each AccessValue In dsAllheader.Tables(0).Rows
                MRPVal = MRPVal + AccessValue("AccessableValue")
            Next

            Dim VatValue As Object
            ' CenVAT is summed the same way; this total, not the HNode attribute, is what gets
            ' printed as the duty amount.
            For Each VatValue In dsAllheader.Tables(0).Rows
                VatTotal1 = VatTotal1 + VatValue("CenVAT")
            Next

            ' The line appears when either Abate or AccessableValue exists and is non-empty. The
            ' ?. operator turns a missing attribute into Nothing, which VB compares equal to "".
            ' Example: Abate "30" and a row sum of 700 give "Value (30% On MRP) - RS. 700" in the
            ' current precision.
            If Not HNode.Attributes.GetNamedItem("Abate") Is Nothing Or Not HNode.Attributes.GetNamedItem("AccessableValue") Is Nothing Then

                If HNode.Attributes("Abate")?.Value <> "" Or HNode.Attributes("AccessableValue")?.Value <> "" Then
                    RWSBillPrint.CellAccessableValue.Text = "Value (" & HNode.Attributes("Abate")?.Value & "% On MRP)" _
    & " - RS. " _
    & Format(MRPVal, PrecisionText)

                End If
            End If
            '' Vat Centa 
            If HNode.Attributes.GetNamedItem("HCenvat") IsNot Nothing Then
                ' Excise rate caption taken from HCenvat, e.g. "12" gives "Central Excise Duty @
                ' 12%".
                If HNode.Attributes("HCenvat").Value <> "" Then
                    RWSBillPrint.lblEDutyPer.Text = "Central Excise Duty @ " & HNode.Attributes("HCenvat").Value & "%"
                End If
            End If

            ' The CenVAT attribute only gates the cell; the amount shown is the summed VatTotal1.
            If HNode.Attributes.GetNamedItem("CenVAT") IsNot Nothing Then
                If HNode.Attributes("CenVAT").Value <> "" Then
                    RWSBillPrint.CellEDutyAmt.Text = Format(VatTotal1, PrecisionText)
                End If
            End If

            ''(SubTotal Here)
            If HNode.Attributes.GetNamedItem("CenVAT") IsNot Nothing Then
                ' SubTotal2 adds the summed excise to SubTotal1, e.g. 900 + 108 = 1008. Total2
                ' receives the formatted string, which is implicitly converted back to Double.
                If HNode.Attributes("CenVAT").Value <> "" Then
                    RWSBillPrint.CellSubTotal2.Text = Format(Total1 + VatTotal1, PrecisionText)
                    Total2 = Format(Total1 + VatTotal1, PrecisionText)
                End If
            Else
                ' With no CenVAT attribute at all, SubTotal2 repeats SubTotal1.
                RWSBillPrint.CellSubTotal2.Text = Format(Total1, PrecisionText)
                Total2 = Format(Total1, PrecisionText)
            End If

            ' The tax caption includes the description text in brackets.
            If HTNode.Attributes.GetNamedItem("TaxDescription") IsNot Nothing Then
                If HTNode.Attributes("TaxDescription").Value <> "" Then
                    RWSBillPrint.lblTNCSTAmt.Text = "Add TNVAT/CST (" & HTNode.Attributes("TaxDescription").Value & ")"
                End If
            End If

            '' tn vat percent
            If HTNode.Attributes.GetNamedItem("TtlTNGSTAmount") IsNot Nothing Then


                ' The tax amount is printed raw, while ItemVat keeps the formatted value as a
                ' Double for SubTotal3.
                If (HTNode.Attributes("TtlTNGSTAmount").Value <> "") Then
                    RWSBillPrint.CellTNCSTAmt.Text = HTNode.Attributes("TtlTNGSTAmount").Value
                    ItemVat = Format(CType(HTNode.Attributes("TtlTNGSTAmount").Value, Double), PrecisionText)
                End If
            End If
            ' SubTotal3 adds the tax to SubTotal2, e.g. 1008 + 50.4 = 1058.4.
            RWSBillPrint.CellSubTotal3.Text = Format(Total2 + ItemVat, PrecisionText)
            ' CType to Integer rounds half to even, so the round-off is the sign-flipped fraction.
            ' For example, 945.60 gives 946 and +0.40, 945.40 gives 945 and -0.40, and 946.50
            ' gives 946 and -0.50.
            RWSBillPrint.CellRoundOff.Text = Format((CType(HTNode.Attributes("GrandTotal").Value, Double) - _
                                                        CType(HTNode.Attributes("GrandTotal").Value, Integer)) * (-1), PrecisionText)

            '---------totalamount---------------
            RWSBillPrint.cellTotalQty.Text = HTNode.Attributes("TtlQuantity").Value
            ' The printed total is the same rounded integer used for the round-off, shown in the
            ' precision pattern.
            RWSBillPrint.cellTotalAmount.Text = Format(CType(HTNode.Attributes("GrandTotal").Value, Integer), PrecisionText)

            ' Words are produced from the rounded integer, so they match cellTotalAmount rather
            ' than the unrounded GrandTotal.
            RWSBillPrint.lblAmtInWords.Text = Fennoren.Web.Help.Helper.AmountInWords(CType(HTNode.Attributes("GrandTotal").Value, Integer))

            ' Remarks fill the additional-info cell when present and non-empty.
            If HTNode.Attributes.GetNamedItem("Remarks") IsNot Nothing Then
                If HTNode.Attributes("Remarks").Value <> "" Then
                    RWSBillPrint.XrAdditionalInfo.Text = HTNode.Attributes("Remarks").Value
                End If

            End If

            ' Stage name reported if the size grid build or binding fails.
            ErrorCk = "Products"
            '*************///product from detail table////***************
            dtableWSPrint = New DataTable
            ' Grid layout for the report detail band. Each product uses two consecutive rows: a
            ' quantity row carrying SlNo, codes, style, per-size quantities and TotalQuantity,
            ' then an amount row carrying per-size rates and TotalAmount. Size columns are strings
            ' because a cell may hold a pair "left/right" for two sizes sharing one column.
            dtableWSPrint.Columns.Add(New DataColumn("SlNo", GetType(String)))
            dtableWSPrint.Columns.Add(New DataColumn("ChapterNumber", GetType(String)))
            dtableWSPrint.Columns.Add(New DataColumn("ProductName", GetType(String)))
            dtableWSPrint.Columns.Add(New DataColumn("AlternateProductCodes", GetType(String)))
            dtableWSPrint.Columns.Add(New DataColumn("Style", GetType(String)))
            dtableWSPrint.Columns.Add(New DataColumn("Size1", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("Size2", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("Size3", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("Size4", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("Size5", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("Size6", Type.GetType("System.String")))
            dtableWSPrint.Columns.Add(New DataColumn("TotalQuantity", Type.GetType("System.Decimal")))
            dtableWSPrint.Columns.Add(New DataColumn("TotalAmount", Type.GetType("System.Decimal")))

            ' Serial number counts products, not table rows, and advances only when a new product
            ' pair is added.
            SLNo = 1
            For Each drWSaleDetail In dsWSaleDetail.Tables(0).Rows
                ' Reads the size code, quantity and rate of the detail line. A DBNull in Quantity
                ' or Amount makes the Double assignment throw.
                sizedesc = drWSaleDetail("SizeDesc")
                quantity = drWSaleDetail("Quantity")
                rate = drWSaleDetail("Amount")
                QtyCell = ""
                SecondQty = ""
                AmountCell = ""
                SecondAmount = ""
                ' Finds an existing product by alternate code and style, with quotes doubled for
                ' DataTable.Select filter syntax. Only quantity rows hold these values, so a match
                ' is always a quantity row and SizeRow + 1 is its amount row.
                Dim drArticleCode As DataRow() = dtableWSPrint.Select("AlternateProductCodes='" & drWSaleDetail("AlternateProductCodes").ToString.Replace("'", "''") & "' AND Style='" & drWSaleDetail("GarmentTypeDesc").ToString.Replace("'", "''") & "'")
                If (drArticleCode.Length > 0) Then
                    SizeRow = dtableWSPrint.Rows.IndexOf(drArticleCode(0))
                    Dim QtyParts, AmountParts As String()
                    ' Size codes are bucketed into columns. Size2 takes "80"/"40" in the left half
                    ' of "a/b", "110"/"30" in the right half, and "M" as a plain number.
                    If sizedesc = "40" Or sizedesc = "30" Or sizedesc = "80" Or sizedesc = "M" Or sizedesc = "110" Then
                        ' IIf evaluates both branches and returns an Object; an empty cell becomes
                        ' 0, which turns into the string "0" on assignment to QtyCell.
                        QtyCell = IIf(Not dtableWSPrint.Rows(SizeRow)("Size2") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size2"), 0)

                        QtyParts = QtyCell.Split("/")
                        AmountCell = IIf(Not dtableWSPrint.Rows(SizeRow + 1)("Size2") Is DBNull.Value, dtableWSPrint.Rows(SizeRow + 1)("Size2"), 0)
                        AmountParts = AmountCell.Split("/")
                        ' A cell without a slash has no right half, so the second part is taken as
                        ' 0.
                        If QtyParts.Count = 1 Then
                            SecondQty = 0
                        Else
                            SecondQty = QtyParts(1)
                        End If
                        If AmountParts.Count = 1 Then
                            SecondAmount = 0
                        Else
                            SecondAmount = AmountParts(1)
                        End If


                        ' Left-half sizes add the quantity to the first part and keep the second,
                        ' e.g. cell "3/2" plus 4 gives "7/2". The amount cell's left part is
                        ' replaced by the current rate, not summed.
                        If sizedesc = "80" Or sizedesc = "40" Then

                            If CType(SecondQty, Double) = 0 Then
                                SecondQty = "/0"
                            Else
                                SecondQty = "/" & SecondQty
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size2") = CType(QtyParts(0), Double) + quantity & SecondQty

                            If CType(SecondAmount, Double) = 0 Then
                                SecondAmount = "/0"
                            Else
                                SecondAmount = "/" & SecondAmount
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size2") = rate & SecondAmount

                        ElseIf sizedesc = "110" Or sizedesc = "30" Then
                            ' Right-half sizes keep the first part and add to the second, e.g.
                            ' "3/2" plus 4 gives "3/6". An empty cell read as "0" with quantity 5
                            ' gives "0/5".
                            If QtyParts(0) = "" Then
                                QtyParts(0) = "0/"
                            Else
                                QtyParts(0) = QtyParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size2") = QtyParts(0) & CType(SecondQty, Double) + quantity

                            If AmountParts(0) = "" Then
                                AmountParts(0) = "0/"
                            Else
                                AmountParts(0) = AmountParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size2") = AmountParts(0) & rate

                        Else
                            ' A plain size ("M") adds to the first part only; any right half in
                            ' the cell is dropped. The amount cell takes the current rate.
                            dtableWSPrint.Rows(SizeRow)("Size2") = CType(QtyParts(0), Double) + quantity

                            dtableWSPrint.Rows(SizeRow + 1)("Size2") = rate
                        End If

                    ElseIf sizedesc = "42" Or sizedesc = "32" Or sizedesc = "85" Or sizedesc = "L" Then
                        QtyCell = IIf(Not dtableWSPrint.Rows(SizeRow)("Size3") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size3"), 0)

                        QtyParts = QtyCell.Split("/")
                        AmountCell = IIf(Not dtableWSPrint.Rows(SizeRow + 1)("Size3") Is DBNull.Value, dtableWSPrint.Rows(SizeRow + 1)("Size3"), 0)
                        AmountParts = AmountCell.Split("/")
                        If QtyParts.Count = 1 Then
                            SecondQty = 0
                        Else
                            SecondQty = QtyParts(1)
                        End If
                        If AmountParts.Count = 1 Then
                            SecondAmount = 0
                        Else
                            SecondAmount = AmountParts(1)
                        End If
                        If sizedesc = "42" Or sizedesc = "85" Then


                            If CType(SecondQty, Double) = 0 Then
                                SecondQty = "/0"
                            Else
                                SecondQty = "/" & SecondQty
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size3") = CType(QtyParts(0), Double) + quantity & SecondQty

                            If CType(SecondAmount, Double) = 0 Then
                                SecondAmount = "/0"
                            Else
                                SecondAmount = "/" & SecondAmount
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size3") = rate & SecondAmount
                        Else


                            If QtyParts(0) = "" Then
                                QtyParts(0) = "0/"
                            Else
                                QtyParts(0) = QtyParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size3") = QtyParts(0) & CType(SecondQty, Double) + quantity

                            If AmountParts(0) = "" Then
                                AmountParts(0) = "0/"
                            Else
                                AmountParts(0) = AmountParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size3") = AmountParts(0) & rate

                        End If

                    ElseIf sizedesc = "44" Or sizedesc = "34" Or sizedesc = "90" Or sizedesc = "XL" Then
                        QtyCell = IIf(Not dtableWSPrint.Rows(SizeRow)("Size4") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size4"), 0)

                        QtyParts = QtyCell.Split("/")
                        AmountCell = IIf(Not dtableWSPrint.Rows(SizeRow + 1)("Size4") Is DBNull.Value, dtableWSPrint.Rows(SizeRow + 1)("Size4"), 0)
                        AmountParts = AmountCell.Split("/")
                        If QtyParts.Count = 1 Then
                            SecondQty = 0
                        Else
                            SecondQty = QtyParts(1)
                        End If
                        If AmountParts.Count = 1 Then
                            SecondAmount = 0
                        Else
                            SecondAmount = AmountParts(1)
                        End If

                        If sizedesc = "44" Or sizedesc = "90" Then
                            If CType(SecondQty, Double) = 0 Then
                                SecondQty = "/0"
                            Else
                                SecondQty = "/" & SecondQty
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size4") = CType(QtyParts(0), Double) + quantity & SecondQty

                            If CType(SecondAmount, Double) = 0 Then
                                SecondAmount = "/0"
                            Else
                                SecondAmount = "/" & SecondAmount
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size4") = rate & SecondAmount
                        Else
                            If QtyParts(0) = "" Then
                                QtyParts(0) = "0/"
                            Else
                                QtyParts(0) = QtyParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size4") = QtyParts(0) & CType(SecondQty, Double) + quantity

                            If AmountParts(0) = "" Then
                                AmountParts(0) = "0/"
                            Else
                                AmountParts(0) = AmountParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size4") = AmountParts(0) & rate
                        End If

                    ElseIf sizedesc = "46" Or sizedesc = "36" Or sizedesc = "95" Or sizedesc = "XXL" Then
                        QtyCell = IIf(Not dtableWSPrint.Rows(SizeRow)("Size5") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size5"), 0)

                        QtyParts = QtyCell.Split("/")
                        AmountCell = IIf(Not dtableWSPrint.Rows(SizeRow + 1)("Size5") Is DBNull.Value, dtableWSPrint.Rows(SizeRow + 1)("Size5"), 0)
                        AmountParts = AmountCell.Split("/")
                        If QtyParts.Count = 1 Then
                            SecondQty = 0
                        Else
                            SecondQty = QtyParts(1)
                        End If
                        If AmountParts.Count = 1 Then
                            SecondAmount = 0
                        Else
                            SecondAmount = AmountParts(1)
                        End If

                        If sizedesc = "46" Or sizedesc = "95" Then
                            If CType(SecondQty, Double) = 0 Then
                                SecondQty = "/0"
                            Else
                                SecondQty = "/" & SecondQty
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size5") = CType(QtyParts(0), Double) + quantity & SecondQty

                            If CType(SecondAmount, Double) = 0 Then
                                SecondAmount = "/0"
                            Else
                                SecondAmount = "/" & SecondAmount
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size5") = rate & SecondAmount
                        Else
                            If QtyParts(0) = "" Then
                                QtyParts(0) = "0/"
                            Else
                                QtyParts(0) = QtyParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size5") = QtyParts(0) & CType(SecondQty, Double) + quantity

                            If AmountParts(0) = "" Then
                                AmountParts(0) = "0/"
                            Else
                                AmountParts(0) = AmountParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow + 1)("Size5") = AmountParts(0) & rate
                        End If

                    ElseIf sizedesc = "38" Or sizedesc = "100" Then
                        ' Size6 holds a single plain value: the late-bound + converts a stored
                        ' string to a number, e.g. "5" plus 3 gives 8. The amount cell keeps the
                        ' latest rate.
                        dtableWSPrint.Rows(SizeRow)("Size6") = IIf(Not dtableWSPrint.Rows(SizeRow)("Size6") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size6"), 0) + quantity
                        dtableWSPrint.Rows(SizeRow + 1)("Size6") = rate
                    Else
                        ' Every size code not matched above lands in Size1: "75"/"39" on the left,
                        ' "105"/"28" on the right, and anything else as a plain number.
                        QtyCell = IIf(Not dtableWSPrint.Rows(SizeRow)("Size1") Is DBNull.Value, dtableWSPrint.Rows(SizeRow)("Size1"), 0)

                        QtyParts = QtyCell.Split("/")
                        AmountCell = IIf(Not dtableWSPrint.Rows(SizeRow + 1)("Size1") Is DBNull.Value, dtableWSPrint.Rows(SizeRow + 1)("Size1"), 0)
                        AmountParts = AmountCell.Split("/")
                        If QtyParts.Count = 1 Then
                            SecondQty = 0
                        Else
                            SecondQty = QtyParts(1)
                        End If
                        If AmountParts.Count = 1 Then
                            SecondAmount = 0
                        Else
                            SecondAmount = AmountParts(1)
                        End If
                        If sizedesc = "75" Or sizedesc = "39" Then


                            If CType(SecondQty, Double) = 0 Then
                                SecondQty = "/0"
                            Else
                                SecondQty = "/" & SecondQty
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size1") = CType(QtyParts(0), Double) + quantity & SecondQty

                            If CType(SecondAmount, Double) = 0 Then
                                SecondAmount = "/0"
                            Else
                                SecondAmount = "/" & SecondAmount
                            End If

                            dtableWSPrint.Rows(SizeRow + 1)("Size1") = rate & SecondAmount
                        ElseIf sizedesc = "105" Or sizedesc = "28" Then


                            If QtyParts(0) = "" Then
                                QtyParts(0) = "0/"
                            Else
                                QtyParts(0) = QtyParts(0) & "/"
                            End If
                            dtableWSPrint.Rows(SizeRow)("Size1") = QtyParts(0) & CType(SecondQty, Double) + quantity

                            If AmountParts(0) = "" Then
                                AmountParts(0) = "0/"
                            Else
                                AmountParts(0) = AmountParts(0) & "/"
                            End If

                            dtableWSPrint.Rows(SizeRow + 1)("Size1") = AmountParts(0) & rate
                        Else
                            dtableWSPrint.Rows(SizeRow)("Size1") = CType(QtyParts(0), Double) + quantity
                            dtableWSPrint.Rows(SizeRow + 1)("Size1") = rate
                        End If
                    End If

                    ''Total Qty And Amount

                    dtableWSPrint.Rows(SizeRow)("TotalQuantity") = dtableWSPrint.Rows(SizeRow)("TotalQuantity") + quantity
                    ' TotalQuantity on the quantity row grows by the line quantity. TotalAmount on
                    ' the amount row grows by rate times quantity, e.g. 200 + 50 × 3 = 350. The
                    ' formatted string is converted into the Decimal column.
                    dtableWSPrint.Rows(SizeRow + 1)("TotalAmount") = Format(dtableWSPrint.Rows(SizeRow + 1)("TotalAmount") + rate * quantity, PrecisionText)
                Else

                    ' First line for this product creates the quantity row and the amount row. The
                    ' amount row never gets the product keys, so the lookup above can only match
                    ' the quantity row.
                    Dim row4 As DataRow = dtableWSPrint.NewRow
                    Dim row5 As DataRow = dtableWSPrint.NewRow
                    row4("SlNo") = SLNo.ToString
                    row4("ChapterNumber") = drWSaleDetail("ChapterNumber")
                    row4("ProductName") = drWSaleDetail("ProductName")
                    row4("AlternateProductCodes") = drWSaleDetail("AlternateProductCodes")
                    row4("Style") = drWSaleDetail("GarmentTypeDesc")
                    ' Initial placement mirrors the merge rules, e.g. a first "30" line with
                    ' quantity 2 and rate 150 writes "0/2" and "0/150" into Size2.
                    If sizedesc = "40" Or sizedesc = "30" Or sizedesc = "80" Or sizedesc = "M" Or sizedesc = "110" Then
                        If sizedesc = "80" Or sizedesc = "40" Then
                            row4("Size2") = quantity & "/0"
                            row5("Size2") = rate & "/0"
                        ElseIf sizedesc = "110" Or sizedesc = "30" Then
                            row4("Size2") = "0" & "/" & quantity
                            row5("Size2") = "0" & "/" & rate
                        Else
                            row4("Size2") = quantity
                            row5("Size2") = rate
                        End If

                    ElseIf sizedesc = "42" Or sizedesc = "32" Or sizedesc = "85" Or sizedesc = "L" Then
                        If sizedesc = "42" Or sizedesc = "85" Then
                            row4("Size3") = quantity & "/0"
                            row5("Size3") = rate & "/0"
                        ElseIf sizedesc = "32" Or sizedesc = "L" Then
                            row4("Size3") = "0" & "/" & quantity
                            row5("Size3") = "0" & "/" & rate
                        End If

                    ElseIf sizedesc = "44" Or sizedesc = "34" Or sizedesc = "90" Or sizedesc = "XL" Then
                        If sizedesc = "44" Or sizedesc = "90" Then
                            row4("Size4") = quantity & "/0"
                            row5("Size4") = rate & "/0"
                        Else
                            row4("Size4") = "0" & "/" & quantity
                            row5("Size4") = "0" & "/" & rate
                        End If
                    ElseIf sizedesc = "46" Or sizedesc = "36" Or sizedesc = "95" Or sizedesc = "XXL" Then
                        If sizedesc = "46" Or sizedesc = "95" Then
                            row4("Size5") = quantity & "/0"
                            row5("Size5") = rate & "/0"
                        Else
                            row4("Size5") = "0" & "/" & quantity
                            row5("Size5") = "0" & "/" & rate
                        End If
                    ElseIf sizedesc = "38" Or sizedesc = "100" Then
                        ' Column lookup by name falls back to a case-insensitive match when no
                        ' exact name exists, so "size6" and "size1" reach the Size6 and Size1
                        ' columns.
                        row4("size6") = quantity
                        row5("Size6") = rate
                    ElseIf sizedesc = "75" Or sizedesc = "39" Then
                        row4("size1") = quantity & "/0"
                        row5("Size1") = rate & "/0"
                    ElseIf sizedesc = "105" Or sizedesc = "28" Then
                        row4("size1") = "0" & "/" & quantity
                        row5("Size1") = "0" & "/" & rate
                    Else
                        row4("size1") = quantity
                        row5("Size1") = rate
                    End If

                    ' Both totals start from this line alone: the quantity, and rate times
                    ' quantity in the precision pattern.
                    row4("TotalQuantity") = quantity
                    row5("TotalAmount") = Format(rate * quantity, PrecisionText)
                    ' The quantity row must be added directly before its amount row, because later
                    ' merges address the amount row as SizeRow + 1.
                    dtableWSPrint.Rows.Add(row4)
                    dtableWSPrint.Rows.Add(row5)

                    SLNo = SLNo + 1
                End If
            Next

            ' Pads the grid with blank rows so it ends with at least 11 rows. Two products (4
            ' rows) get 7 blanks; 11 or more rows add none.
            For i = dtableWSPrint.Rows.Count To 10
                Dim row3 As DataRow = dtableWSPrint.NewRow
                dtableWSPrint.Rows.Add(row3)
            Next
            ' Each report cell is bound to one grid column. The product cell shows
            ' AlternateProductCodes, not ProductName. On each row the total column belonging to
            ' the other row type is empty, so it prints blank.
            RWSBillPrint.DataSource = dtableWSPrint

            RWSBillPrint.cellSlNo.DataBindings.Add("Text", dtableWSPrint, "SlNo")
            RWSBillPrint.CellChaptorNo.DataBindings.Add("Text", dtableWSPrint, "ChapterNumber")
            RWSBillPrint.cellProductName.DataBindings.Add("Text", dtableWSPrint, "AlternateProductCodes")
            RWSBillPrint.cellStyle.DataBindings.Add("Text", dtableWSPrint, "Style")
            RWSBillPrint.cellAttr1.DataBindings.Add("Text", dtableWSPrint, "Size1")
            RWSBillPrint.cellAttr2.DataBindings.Add("Text", dtableWSPrint, "Size2")
            RWSBillPrint.cellAttr3.DataBindings.Add("Text", dtableWSPrint, "Size3")
            RWSBillPrint.cellAttr4.DataBindings.Add("Text", dtableWSPrint, "Size4")
            RWSBillPrint.cellAttr5.DataBindings.Add("Text", dtableWSPrint, "Size5")
            RWSBillPrint.cellAttr6.DataBindings.Add("Text", dtableWSPrint, "Size6")
            RWSBillPrint.cellQuantity.DataBindings.Add("Text", dtableWSPrint, "TotalQuantity")
            RWSBillPrint.cellAmount.DataBindings.Add("Text", dtableWSPrint, "TotalAmount")


            ' The filled report is shown only after all bindings exist; any earlier failure skips
            ' this and leaves the viewer in its designed state.
            rptViewer.Report = RWSBillPrint
            rptViewer.Visible = True
        Catch ex As Exception
            ' Passes the stage reached here to the page-level field that Page_Load's catch block
            ' appends to the error message.
            ErrorCheck = ErrorCk
            Throw ex
        End Try

    End Sub
  
End Class
