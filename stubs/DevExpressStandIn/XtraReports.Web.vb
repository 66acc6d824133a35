' A stand-in for DevExpress's reporting, which no registry here serves (a renderer: not rebuilt):
' the web viewer shows a report as plain HTML, and the toolbar is a print button.
Imports System.Data
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI

Namespace DevExpress.XtraReports.Web

    ''' <summary>Shows each band of its report with its controls' text; the detail band once for each row of the
    ''' report's DataSource, each bound control showing that row's value of its member.</summary>
    Public Class ReportViewer
        Inherits Control

        Public Property Report As XtraReport

        Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
            If Report Is Nothing Then Return
            Dim Html As New StringBuilder("<div class=""report""")
            If Not Report.ForeColor.IsEmpty Then Html.Append(" style=""color:" & ColorTranslator.ToHtml(Report.ForeColor) & """")
            Html.Append(">")
            With Report.Watermark
                If .Text <> "" Then
                    Html.AppendFormat(CultureInfo.InvariantCulture,
                        "<div class=""watermark"" style=""color:{0};opacity:{1:0.##};transform:rotate({2}deg);z-index:{3}"">{4}</div>",
                        ColorTranslator.ToHtml(.ForeColor), (255 - .TextTransparency) / 255, If(.TextDirection = DirectionMode.ForwardDiagonal, -45, 0),
                        If(.ShowBehind, -1, 1), HttpUtility.HtmlEncode(.Text))
                End If
            End With
            Dim Table = TryCast(Report.DataSource, DataTable)
            For Each Band In Report.Bands
                If TypeOf Band Is DetailBand AndAlso Table IsNot Nothing Then
                    For Each Row As DataRow In Table.Rows
                        AppendControl(Html, Band, Row)
                    Next
                Else
                    AppendControl(Html, Band, Nothing)
                End If
            Next
            Writer.Write(Html.Append("</div>").ToString)
        End Sub

        Private Shared Sub AppendControl(ByVal Html As StringBuilder, ByVal Control As XRControl, ByVal Row As DataRow)
            Dim Text = Control.Text
            For Each Binding In Control.DataBindings
                If Binding.PropertyName = "Text" AndAlso Row IsNot Nothing Then Text = Row(Binding.DataMember).ToString
            Next
            Html.Append("<" & Control.HtmlTag & ">").Append(HttpUtility.HtmlEncode(Text).Replace(vbCr, "").Replace(vbLf, "<br/>"))
            For Each Child In Control.Controls
                AppendControl(Html, Child, Row)
            Next
            Html.Append("</" & Control.HtmlTag & ">")
        End Sub
    End Class

    ''' <summary>The report's toolbar: a print button.</summary>
    Public Class ReportToolbar
        Inherits Control

        Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
            Writer.Write("<div class=""toolbar""><button type=""button"" onclick=""window.print()"">Print</button></div>")
        End Sub
    End Class

End Namespace
