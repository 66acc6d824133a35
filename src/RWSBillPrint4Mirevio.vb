Imports DevExpress.XtraReports.UI

''' <summary>The wholesale bill, laid out as a printed invoice: the store, the bill-to address and the bill's
''' particulars; the column heads over one row a product; the totals, the amount in words, the remarks and the print texts.</summary>
Public Class RWSBillPrint4Mirevio
    Inherits XtraReport

    ''' <summary>
    ''' These controls are created once, with the report, and placed by InitializeComponent; being
    ''' Friend, code in the same assembly can set their text or bindings afterwards and the layout
    ''' shows them.
    ''' </summary>
    Friend storebrandname, lblCurrentCustDetails1, lblSupplierAddress, lblBillNo, lblDiscountAmt, lblEDutyPer, lblTNCSTAmt,
        lblAmtInWords, XrAdditionalInfo As New XRLabel
    Friend cellInvoiceCaption, CellInvoiceNumber, CellInvoiceDate, CellBillType, CellTransport, CellLRNo, CellDate,
        CellDestination, CellDoc, CellBankPlace, CellAgent As New XRTableCell
    ''' <summary>
    ''' These twelve cells line up one for one with the twelve heads of the page header, so a column
    ''' added or removed here needs the same there.
    ''' </summary>
    Friend cellSlNo, CellChaptorNo, cellProductName, cellStyle, cellAttr1, cellAttr2, cellAttr3, cellAttr4, cellAttr5, cellAttr6,
        cellQuantity, cellAmount As New XRTableCell
    Friend CellMRPValue, CellDiscountAmt, CellSubTotal1, CellMRPVal, CellAccessableValue, CellEDutyAmt, CellSubTotal2,
        CellTNCSTAmt, CellSubTotal3, CellRoundOff, cellTotalQty, cellTotalAmount As New XRTableCell
    ''' <summary>
    ''' Each of the six print texts sits in a row of its own under the remarks.
    ''' </summary>
    Friend CellWSPrint1, CellWSPrint2, CellWSPrint3, CellWSPrint4, CellWSPrint5, CellWSPrint6 As New XRTableCell

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim ReportHeader As New Band, PageHeader As New Band, Detail As New DetailBand, ReportFooter As New Band
        lblDiscountAmt.Text = "Less Disc"
        lblEDutyPer.Text = "Central Excise Duty"
        lblTNCSTAmt.Text = "Add TNVAT/CST"

        ReportHeader.Controls.AddRange({storebrandname, lblCurrentCustDetails1, Table(
            Row(Caption("Bill To"), lblSupplierAddress),
            Row(cellInvoiceCaption),
            Row(Caption("Invoice No"), CellInvoiceNumber, Caption("Date"), CellInvoiceDate, Caption("Type"), CellBillType),
            Row(Caption("Transport"), CellTransport, Caption("L.R. No"), CellLRNo, Caption("L.R. Date"), CellDate),
            Row(Caption("Destination"), CellDestination, Caption("Doc"), CellDoc, Caption("Bank"), CellBankPlace),
            Row(Caption("Agent"), CellAgent))})
        ' The six size columns, headed with the sizes that the page sorts into each ("a/b": the two sizes of a pair).
        PageHeader.Controls.Add(Table(Row(Caption("Sl.No"), Caption("Chapter"), Caption("Product"), Caption("Style"),
            Caption("39/28 75/105"), Caption("40/30 80/110 M"), Caption("42/32 85/L"), Caption("44/34 90/XL"),
            Caption("46/36 95/XXL"), Caption("38 100"), Caption("Qty"), Caption("Amount"))))
        Detail.Controls.Add(Table(Row(cellSlNo, CellChaptorNo, cellProductName, cellStyle, cellAttr1, cellAttr2, cellAttr3,
            cellAttr4, cellAttr5, cellAttr6, cellQuantity, cellAmount)))
        ReportFooter.Controls.AddRange({Table(
            Row(Caption("Bill No"), lblBillNo, Caption("Total Qty"), cellTotalQty),
            Row(Caption("Total"), CellMRPValue),
            Row(lblDiscountAmt, CellDiscountAmt),
            Row(Caption("Sub Total"), CellSubTotal1),
            Row(CellMRPVal),
            Row(CellAccessableValue),
            Row(lblEDutyPer, CellEDutyAmt),
            Row(Caption("Sub Total"), CellSubTotal2),
            Row(lblTNCSTAmt, CellTNCSTAmt),
            Row(Caption("Sub Total"), CellSubTotal3),
            Row(Caption("Round Off"), CellRoundOff),
            Row(Caption("Grand Total"), cellTotalAmount)),
            lblAmtInWords, Table(
            Row(Caption("Remarks"), XrAdditionalInfo),
            Row(CellWSPrint1), Row(CellWSPrint2), Row(CellWSPrint3), Row(CellWSPrint4), Row(CellWSPrint5), Row(CellWSPrint6))})
        Bands.AddRange({ReportHeader, PageHeader, Detail, ReportFooter})
    End Sub

    Private Shared Function Table(ByVal ParamArray Rows() As XRTableRow) As XRTable
        Dim Result As New XRTable
        Result.Controls.AddRange(Rows)
        Return Result
    End Function

    ''' <summary>A row of the cells; a label is put in a cell of its own.</summary>
    Private Shared Function Row(ByVal ParamArray Controls() As XRControl) As XRTableRow
        ' A row must hold only cells, since the viewer writes a cell as td; a bare label would be
        ' written as a div straight inside the tr.
        Dim Result As New XRTableRow
        For Each Control In Controls
            If TypeOf Control Is XRTableCell Then
                Result.Controls.Add(Control)
            Else
                Dim Cell As New XRTableCell
                Cell.Controls.Add(Control)
                Result.Controls.Add(Cell)
            End If
        Next
        Return Result
    End Function

    Private Shared Function Caption(ByVal Text As String) As XRTableCell
        Return New XRTableCell With {.Text = Text}
    End Function

End Class
