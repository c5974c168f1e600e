Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.TTSelector
    ''' <summary>
    ''' A pick list: the rows of DataSource's first table, one click returning a row to the window
    ''' that opened the list (Grid_SelText), and a Refresh link that raises Reload.
    ''' </summary>
    Public Class TTSelector
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Enum IsSelect
            CheckSelect = 1
            Is_Multi = 2
        End Enum

        Public Event Reload As EventHandler
        Public Property DataSource As DataSet
        ''' <summary>
        ''' The number (from 1) of a column that is returned with the row but not shown.
        ''' </summary>
        Public Property Hidden As Object
        Public Property IsSeletion As IsSelect

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            SelectorGrid.Render(writer, DataSource, CStr(Hidden), If(GetFnName <> "", GetFnName, "Grid_SelText") & "('" & ClientID & "', event)", False)
        End Sub

        Public Overrides Sub RenderEndTag(ByVal writer As HtmlTextWriter)
            MyBase.RenderEndTag(writer)
            SelectorGrid.RenderReload(writer, Me)
        End Sub

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Reload(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The client function that a row click calls, as Grid_SelText, instead of returning the
        ''' row to the opener (for a page that shows the list itself).
        ''' </summary>
        Public Property GetFnName As String

        ''' <summary>
        ''' Binds the list to a DataSource that the page set after its own load.
        ''' </summary>
        Public Sub ExternalDataBind()
            DataBind()
        End Sub
    End Class

    ''' <summary>
    ''' The table rows both pick lists show.
    ''' </summary>
    Friend Module SelectorGrid
        ''' <summary>
        ''' A header row of the column names and one row per data row; the column numbered
        ''' strHidden (from 1) is not shown. With blnCheck every row starts with a check box,
        ''' checked when its Checked column is "Y"; the check state columns (Checked, Auto,
        ''' status) are left out.
        ''' </summary>
        Sub Render(ByVal writer As HtmlTextWriter, ByVal ds As DataSet, ByVal strHidden As String, ByVal strRowClick As String, ByVal blnCheck As Boolean)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub
            Dim dt As DataTable = ds.Tables(0)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            If blnCheck Then writer.RenderBeginTag(HtmlTextWriterTag.Th) : writer.RenderEndTag()
            Dim cols As New List(Of DataColumn)
            For Each col As DataColumn In dt.Columns
                If Not (blnCheck AndAlso {"Checked", "Auto", "status"}.Contains(col.ColumnName)) Then cols.Add(col)
            Next
            For Each col As DataColumn In cols
                FnCell(writer, HtmlTextWriterTag.Th, col.Caption, col.Ordinal + 1 = Val(strHidden))
            Next
            writer.RenderEndTag()
            For Each row As DataRow In dt.Rows
                If strRowClick <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Onclick, strRowClick)
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                If blnCheck Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
                    If CStr(row("Checked")) = "Y" Then writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                    writer.RenderBeginTag(HtmlTextWriterTag.Input)
                    writer.RenderEndTag()
                    writer.RenderEndTag()
                End If
                For Each col As DataColumn In cols
                    FnCell(writer, HtmlTextWriterTag.Td, row(col).ToString(), col.Ordinal + 1 = Val(strHidden))
                Next
                writer.RenderEndTag()
            Next
        End Sub

        Private Sub FnCell(ByVal writer As HtmlTextWriter, ByVal tag As HtmlTextWriterTag, ByVal strText As String, ByVal blnHidden As Boolean)
            If blnHidden Then writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            writer.RenderBeginTag(tag)
            writer.WriteEncodedText(strText)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' The Refresh link, which posts back to the control.
        ''' </summary>
        Sub RenderReload(ByVal writer As HtmlTextWriter, ByVal control As Control)
            writer.AddAttribute(HtmlTextWriterAttribute.Href, control.Page.ClientScript.GetPostBackClientHyperlink(control, "", True))
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.Write("Refresh")
            writer.RenderEndTag()
        End Sub
    End Module
End Namespace

Namespace Global.TTMultiSelector
    ''' <summary>
    ''' A pick list of check boxes: OK returns the checked rows (MultiSel_Return) to the control
    ''' RtnControl of the window that opened the list; a Refresh link raises Reload.
    ''' </summary>
    Public Class TTMultiSelector
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Event Reload As EventHandler
        Public Property DataSource As DataSet
        Public Property Hidden As String
        Public Property RtnControl As String

        ''' <summary>
        ''' Rows get check boxes; kept across postbacks.
        ''' </summary>
        Public Property Multiselect As Boolean
            Get
                Return ViewState("Multiselect") = True
            End Get
            Set(ByVal value As Boolean)
                ViewState("Multiselect") = value
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            TTSelector.SelectorGrid.Render(writer, DataSource, Hidden, "", Multiselect)
        End Sub

        Public Overrides Sub RenderEndTag(ByVal writer As HtmlTextWriter)
            MyBase.RenderEndTag(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "button")
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "OK")
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "MultiSel_Return('" & ClientID & "', '" & RtnControl & "')")
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            TTSelector.SelectorGrid.RenderReload(writer, Me)
        End Sub

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Reload(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
