' Stand-in for the report viewer (Microsoft.Reporting.WebForms), a renderer that can't be had here.
' It renders no report: the control shows the report server, the report path and the parameters it
' was given, so that a page that sets them up runs and can be seen.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Microsoft.Reporting.WebForms
    Public Enum ProcessingMode
        Local = 0
        Remote = 1
    End Enum

    Public Class ReportParameter
        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As String
    End Class

    ''' <summary>
    ''' The report on the report server: where it is and the parameters it is run with.
    ''' </summary>
    Public Class ServerReport
        Public Property ReportServerUrl As Uri
        Public Property ReportPath As String
        Public ReadOnly Property Parameters As New List(Of ReportParameter)
        Public Property Refreshed As Boolean

        Public Sub SetParameters(ByVal reportParameters As IEnumerable(Of ReportParameter))
            For Each parameter As ReportParameter In reportParameters
                Parameters.RemoveAll(Function(p) p.Name = parameter.Name)
                Parameters.Add(parameter)
            Next
        End Sub

        Public Sub Refresh()
            Refreshed = True
        End Sub
    End Class

    ''' <summary>
    ''' Shows, in place of the report, the report's server, path and parameters as a list.
    ''' </summary>
    Public Class ReportViewer
        Inherits WebControl

        Public Property ProcessingMode As ProcessingMode
        Public ReadOnly Property ServerReport As New ServerReport
        Public Property ShowCredentialPrompts As Boolean = True
        Public Property ShowParameterPrompts As Boolean = True

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.Write("<p>Report <span class=""ReportPath"">" & HttpUtility.HtmlEncode(ServerReport.ReportPath) & "</span> on " &
                         HttpUtility.HtmlEncode(If(ServerReport.ReportServerUrl Is Nothing, "", ServerReport.ReportServerUrl.ToString())) & "</p><dl>")
            For Each parameter As ReportParameter In ServerReport.Parameters
                writer.Write("<dt>" & HttpUtility.HtmlEncode(parameter.Name) & "</dt><dd>" & HttpUtility.HtmlEncode(parameter.Value) & "</dd>")
            Next
            writer.Write("</dl>")
        End Sub
    End Class
End Namespace
