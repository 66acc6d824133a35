' A stand-in for DevExpress's reporting, which no registry here serves (a renderer: not rebuilt).
' It holds only the report model that the bill report and its page use; ReportViewer shows it as plain HTML.
Imports System.Drawing
Imports DevExpress.XtraPrinting.Drawing

Namespace DevExpress.XtraReports.UI

    ''' <summary>A control of a report: its text, the controls it holds, and its bindings to a data member.</summary>
    Public Class XRControl
        Public Property Text As String = ""
        Public ReadOnly Property Controls As New List(Of XRControl)
        Public ReadOnly Property DataBindings As New XRBindingCollection

        ''' <summary>The HTML element that the viewer shows the control as.</summary>
        Public Overridable ReadOnly Property HtmlTag As String
            Get
                Return "div"
            End Get
        End Property
    End Class

    Public Class XRBinding
        Public PropertyName As String
        Public DataSource As Object
        Public DataMember As String
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)

        Public Overloads Sub Add(ByVal PropertyName As String, ByVal DataSource As Object, ByVal DataMember As String)
            Add(New XRBinding With {.PropertyName = PropertyName, .DataSource = DataSource, .DataMember = DataMember})
        End Sub
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTable
        Inherits XRControl

        Public Overrides ReadOnly Property HtmlTag As String
            Get
                Return "table"
            End Get
        End Property
    End Class

    Public Class XRTableRow
        Inherits XRControl

        Public Overrides ReadOnly Property HtmlTag As String
            Get
                Return "tr"
            End Get
        End Property
    End Class

    Public Class XRTableCell
        Inherits XRControl

        Public Overrides ReadOnly Property HtmlTag As String
            Get
                Return "td"
            End Get
        End Property
    End Class

    ''' <summary>A band of a report, shown once.</summary>
    Public Class Band
        Inherits XRControl
    End Class

    ''' <summary>The band shown once for each row of the report's data source.</summary>
    Public Class DetailBand
        Inherits Band
    End Class

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property ForeColor As Color
        Public ReadOnly Property Watermark As New Watermark
        Public ReadOnly Property Bands As New List(Of Band)
    End Class

End Namespace
