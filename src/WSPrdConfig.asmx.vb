Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data
Imports System.Web.Mail

Imports WELNONOFRW.FRW


<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/WSPrdConfig")> _
Public Class WSPrdConfig
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' These per-instance helpers are shared by every web method below: objUIDAl saves and fetches
    ''' configuration records, objTxn opens and closes connections keyed by a transaction id string,
    ''' objBConfg supplies the connection string, objTdll turns XML into a DataSet and oSeqCret
    ''' reads and writes sequence values.
    ''' </summary>
    Private objUIDAl As New clsUIFunctions
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private oSeqCret As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Releases the designer's component container before the base service is disposed.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    ''' <summary>
    ''' Passes the XML and user straight to FnPrdConFigSave and returns its code unchanged unless it
    ''' is "0". A "0" becomes an empty string, so a result of "E1" comes back as "E1" and "0" comes
    ''' back as "".
    ''' </summary>
    <WebMethod()> Public Function PrdConfigSave(ByVal strXML As String, ByVal user As String) As String
        Dim xError As String


        Try
            xError = objUIDAl.FnPrdConFigSave(strXML, user)
            If xError <> "0" Then
                Return xError
            Else
                Return ""
            End If

        Catch exp As Exception
            Throw exp


        End Try
    End Function
    ''' <summary>
    ''' Unlike PrdConfigSave, this returns the caller's own id rather than the helper's code. With
    ''' id "P7", a helper result of "1" returns "P7", while "0" returns "".
    ''' </summary>
    <WebMethod()> Public Function PrdConfigModSave(ByVal strXML As String, ByVal user As String, ByVal id As String) As String
        Dim xError As String


        Try
            xError = objUIDAl.FnPrdConfigModSave(strXML, user, id)
            If xError <> "0" Then
                Return id
            Else
                Return ""
            End If

        Catch exp As Exception
            Throw exp

        End Try
    End Function
    ''' <summary>
    ''' FnPrdConfigFetchFromDB returns a status in element 0 and record XML in element 1. Any status
    ''' other than "0" builds an HTML table from that XML. A status of "0" returns the fixed "No
    ''' data Pending" text.
    ''' </summary>
    <WebMethod()> Public Function PrdConfigGetAll(ByVal caller As String) As String
        Dim apxError(2) As String


        Try
            apxError = objUIDAl.FnPrdConfigFetchFromDB
            If apxError(0) <> "0" Then
                Dim tempds As New DataSet
                tempds = objTdll.FnXMLToDS(apxError(1), "")
                Dim xStr As String = ""
                xStr = "<table width='100%'>"
                xStr += "<tr>"
                ' Both the header loop and the cell loop start at index 1, so column 0 never
                ' appears. The header and row cells still line up with each other.
                For xI As Integer = 1 To tempds.Tables(0).Columns.Count - 1
                    xStr = xStr + "<td>" + tempds.Tables(0).Columns(xI).ColumnName + "</td>"
                Next
                xStr += "</tr>"
                For Each xRow As DataRow In tempds.Tables(0).Rows

                    xStr += "<tr>"
                    For xI As Integer = 1 To xRow.ItemArray.Length - 1
                        ' Null database values become a single-space cell, so every row keeps the
                        ' same number of cells as the header.
                        If xRow(xI) Is DBNull.Value Then
                            xStr += "<td> </td>"
                        Else
                            xStr = xStr + "<td>" + CType(xRow(xI), String) + "</td>"
                        End If

                    Next
                    ' The row must have pkid, "Created By" and "Create Date" columns, or the item
                    ' lookups here and below throw. There is no header cell over the radio column.
                    Dim pkid As String = CType(xRow("pkid"), String)

                    ' The postback argument joins four values with colons: pkid, caller, creator
                    ' and create date. For example, pkid 12 and caller "List" produce "12:List:"
                    ' followed by the creator and the date.
                    xStr += "<td><INPUT type='radio' onclick=__doPostBack('Radio1','" + pkid + ":" + caller + ":" + xRow("Created By") + ":" + xRow("Create Date") + "');> </td>"

                    xStr += "</tr>"
                Next
                xStr += "</table>"
                Return xStr

            Else
                Return "No data Pending"


            End If

        Catch exp As Exception
            Throw exp

        End Try

    End Function
    ''' <summary>
    ''' The sequence for Purpose is advanced before the save runs. That advance stays in place even
    ''' when FnSaveFrApprov then returns an error. A non-"0" result is wrapped in an Error element,
    ''' and "0" returns an empty string.
    ''' </summary>
    <WebMethod()> Public Function SndForAprov(ByVal strXML As String, ByVal user As String, ByVal id As String, ByVal Purpose As String) As String
        Dim xError As String
        Try
            FnSetAutoNum(Purpose)
            xError = objUIDAl.FnSaveFrApprov(strXML, user, id)
            If xError <> "0" Then
                Return "<Error>" + xError + "</Error>"
            Else
                Return ""
            End If

        Catch exp As Exception
            Throw exp

        Finally


        End Try
    End Function
    ''' <summary>
    ''' Builds the same table as PrdConfigGetAll, but the rows come from FnPrdConfigForPur for one
    ''' purpose. Purpose takes the second slot of each radio button's postback argument. The
    ''' empty-result message also names the purpose.
    ''' </summary>
    <WebMethod()> Public Function GetPrdXmlFor(ByVal Purpose As String) As String
        Dim apxError(2) As String


        Try
            apxError = objUIDAl.FnPrdConfigForPur(Purpose)
            If apxError(0) <> "0" Then
                Dim tempds As New DataSet
                tempds = objTdll.FnXMLToDS(apxError(1), "")
                Dim xStr As String = ""
                xStr = "<table width='100%'>"
                xStr += "<tr>"
                For xI As Integer = 1 To tempds.Tables(0).Columns.Count - 1
                    xStr = xStr + "<td>" + tempds.Tables(0).Columns(xI).ColumnName + "</td>"
                Next
                xStr += "</tr>"
                For Each xRow As DataRow In tempds.Tables(0).Rows

                    xStr += "<tr>"
                    For xI As Integer = 1 To xRow.ItemArray.Length - 1
                        If xRow(xI) Is DBNull.Value Then
                            xStr += "<td> </td>"
                        Else
                            xStr = xStr + "<td>" + CType(xRow(xI), String) + "</td>"
                        End If

                    Next
                    Dim pkid As String = CType(xRow("pkid"), String)

                    xStr += "<td><INPUT type='radio' onclick=__doPostBack('Radio1','" + pkid + ":" + Purpose + ":" + xRow("Created By") + ":" + xRow("Create Date") + "');> </td>"

                    xStr += "</tr>"
                Next
                xStr += "</table>"
                Return xStr

            Else
                Return "No data Pending For " + Purpose


            End If

        Catch exp As Exception
            Throw exp

        End Try

    End Function
    ''' <summary>
    ''' The first argument to FnProdCnfgDetails is a random number from 0 to 99998, sent as text.
    ''' The helper's product result in element 1 is returned only when the status is zero.
    ''' </summary>
    <WebMethod()> Public Function ApprovePrdConfig(ByVal strXML As String, ByVal CrtdBy As String, ByVal CrtdDt As String, ByVal ApprvdBy As String, ByVal ApprvdDt As String, ByVal id As String) As String
        Dim SpProCalls As Random
        Dim apxError(2) As String


        Try
            SpProCalls = New Random()
            apxError = objUIDAl.FnProdCnfgDetails(SpProCalls.Next(99999).ToString(), strXML, CrtdBy, CrtdDt, ApprvdBy, ApprvdDt, id)
            ' The string status is compared with the number 0, so VB converts it to a number
            ' first. "0" passes, and text that is not numeric throws an InvalidCastException.
            If apxError(0) <> 0 Then
                Return "Error in Creating Product"
            End If

            Return apxError(1)

        Catch exp As Exception
            Throw exp

        End Try

    End Function
    ''' <summary>
    ''' Reads the next value for a purpose without writing it back, because SetNextValue is not
    ''' called here. If the XML has no table or no row, "Error" is returned.
    ''' </summary>
    <WebMethod()> Public Function GetPrdID(ByVal purpose As String) As String
        Dim strRishi As String = "Error"
        Dim ds As New DataSet
        Dim dsSeq As New DataSet
        Dim SpProCalls As New Random()
        ' A random number from 0 to 999998 becomes the key for the connection that is opened here
        ' and closed in Finally.
        Dim OldTxnID As String = SpProCalls.Next(999999).ToString()


        Try

            ds = New DataSet
            dsSeq = New DataSet

            objTxn.FuncCreateConnection(OldTxnID, objBConfg.GetCnStr)
            ds = objTdll.FnXMLToDS(oSeqCret.GetNextValue(OldTxnID, purpose, ""), "")
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    strRishi = ds.Tables(0).Rows(0).Item("Value")
                    Return strRishi
                End If
            End If
            Return strRishi
        Catch exp As Exception
            Throw exp
        Finally
            ' The connection is closed on both return paths and when an exception is thrown.
            objTxn.FuncCloseConnection(OldTxnID)
        End Try

    End Function
    ''' <summary>
    ''' Reads the next value for the purpose and then stores it back through SetNextValue. If the
    ''' write reports Changed other than "0", the value it returns replaces the one read. That final
    ''' value is never returned, so callers depend only on the stored update.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String)
        Dim strRishi As String = "Error"
        Dim ds As New DataSet
        Dim dsSeq As New DataSet
        Dim SpProCalls As New Random()
        Dim OldTxnID As String = SpProCalls.Next(999999).ToString()


        Try

            ds = New DataSet
            dsSeq = New DataSet
            objTxn.FuncCreateConnection(OldTxnID, objBConfg.GetCnStr)
            ds = objTdll.FnXMLToDS(oSeqCret.GetNextValue(OldTxnID, strPurpose, ""), "")
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    strRishi = ds.Tables(0).Rows(0).Item("Value")
                    dsSeq = objTdll.FnXMLToDS(oSeqCret.SetNextValue(OldTxnID, strRishi, strPurpose, "Error", ""), "")
                    ' The code assumes SetNextValue always yields at least one table and one row.
                    ' If it does not, this lookup throws, and the connection is still closed in
                    ' Finally.
                    If dsSeq.Tables(0).Rows(0).Item("Changed") <> "0" Then
                        strRishi = dsSeq.Tables(0).Rows(0).Item("Value")
                    End If
                End If
            End If
        Catch exp As Exception
            Throw exp
        Finally
            objTxn.FuncCloseConnection(OldTxnID)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as PrdConfigModSave: the id comes back when FnApprvProductMod
    ''' returns anything other than "0".
    ''' </summary>
    <WebMethod()> Public Function ProductApprove(ByVal strXML As String, ByVal user As String, ByVal id As String) As String
        Dim xError As String


        Try
            xError = objUIDAl.FnApprvProductMod(strXML, user, id)
            If xError <> "0" Then
                Return id
            Else
                Return ""
            End If

        Catch exp As Exception
            Throw exp

        End Try
    End Function

End Class
