' A stand-in for DevExpress's reporting, which no registry here serves (a renderer: not rebuilt): a report's watermark.
Imports System.Drawing

Namespace DevExpress.XtraPrinting.Drawing

    Public Enum DirectionMode
        Horizontal
        ForwardDiagonal
    End Enum

    Public Class Watermark
        Public Property Text As String = ""
        Public Property TextDirection As DirectionMode
        Public Property ShowBehind As Boolean
        ''' <summary>0 (opaque) to 255 (invisible).</summary>
        Public Property TextTransparency As Integer
        Public Property ForeColor As Color
    End Class

End Namespace
