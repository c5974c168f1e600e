' Business layer for the query-view screen and for name lookups by product, branch, cashier, loan,
' customer and account. Each lookup passes its key to clsDALBusnValidation and turns an empty
' answer into "0". Fn_sSAM_SelQry drives the enquiry: it unpacks the screen XML, checks the
' branch, and reads the input type and query configured for the chosen purpose. It then runs that
' query through ClsDAL_QryVw and returns a status code with the reply XML. The schema and caption
' strings set through the two properties are copied to ClsDAL_QryVw before each of its calls.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Configuration
Imports System.Configuration.ConfigurationManager
Imports System.EnterpriseServices
Imports System.Transactions
Imports TTDataAccess.FRW
Imports TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONO.SAM.DAL
Imports WELNONO.CES.DAL
Imports WELNONO.WELNONOGEN
Imports System.Web.UI.Page
Imports System.Linq
Imports System.Xml
Imports System.Web


Namespace SAM.BL
Public Class clsBlQryVw
    Dim strlang As String
    Dim objDALBsnVal As New clsDALBusnValidation
    Dim strRtnValue As String
    Dim ObjDalQry As New WELNONO.SAM.DAL.ClsDAL_QryVw
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrBrId, strQry, strInpType, strResult, strPurp As String
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ColnEntVar() As Collection
    Dim ds As DataSet
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
#Region "Function SelProduct Head id"
    '@SelProduct Head id

    Public Function Fn_sSelPrdHeadID(ByVal strUniqueID As String, ByVal strPrdID As String)
        ' No return type is declared, so the string comes back as Object. An empty result, or
        ' Nothing, becomes "0", since VB compares Nothing as equal to "".
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sSelPrdHeadID(strUniqueID, strPrdID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Function to fetch branch name"
    '@Fn_sSelBrName
    Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
        ' Same pattern as Fn_sSelPrdHeadID: the branch name from clsDALBusnValidation, or "0" when
        ' the lookup gives nothing.
        Try
            strRtnValue = objDALBsnVal.Fn_SAM_sSelBrName(strUniqueID, strBrID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    '@Sam_sSelProductName
    Public Function Fn_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
        ' Product name lookup; an empty or Nothing answer is reported as "0".
        Try
            strRtnValue = objDALBsnVal.Fn_SAM_sSelProductName(strUniqueID, strPrdID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get

            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get

            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

#Region "Fn_sSAM_SelQry"
    '@ Fn_sSAM_SelQry
    Public Function Fn_sSAM_SelQry(ByVal strUniqueID As String, ByVal strXmlmsg() As String) As String()
        ' Element 0 of the result is "-1" when the configured query ran, "0" when the branch check
        ' or the run failed, and "2" when FnSAM_SelPurp gave no usable row for the purpose.
        ' Element 1 is always XML rebuilt with the current message string.
        Try
            Dim _CControl As String
            Dim objCDataTable As New DataTable("TBLCONTROLDEF")
            Dim rtn_result(2) As String
            Dim ValRtnVal(3) As String
            Dim EnqRtnVal(2) As String
            Dim Params As New Collection
            Dim Values As New Collection
            Dim ObjDS As New DataSet
            Dim ObjDS1 As New DataSet
            Dim LOnQry, AcctType As Object
            Dim Resultset As DataSet
            Dim BRValid() As String
            ' The screen XML is parsed twice. The first pass uses the screen schema and fills the
            ' entity collections and ds, whose TBLCONTROLDEF row carries BrId and Purp. The second
            ' pass fills ObjDS, whose first row supplies the menu id and evBrId used by the branch
            ' check.
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ColnEntVar, ds, _CControl, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), ObjDS, ObjDS1, _CControl)
            'fetching the inputs from the xml schema
            AcctType = ObjDS.Tables(0).Rows(0)("evMnuId") 'For Account menu check
            LOnQry = ObjDS.Tables(0).Rows(0)("evBrId") ' For loan Availability Check
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrBrId = ds.Tables("TBLCONTROLDEF").Rows(0).Item("BrId")
            ' Element 1 of rtn_result is refreshed with XML from the current dataset before every
            ' call into ClsDAL_QryVw, and each call receives the whole array.
            rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, _CControl)
            'Validating presence of branch in Configuration table.
            ObjDalQry.ScrXmlSchema = _ScrXmlSchema
            ObjDalQry.ScrXmlCaption = _ScrXmlCaption
            BRValid = ObjDalQry.Fn_SAM_sSelBrName(strUniqueID, rtn_result)
            ' The branch-name reply is parsed into Resultset, which becomes the reply XML if the
            ' branch check below fails.
            objXMLMsg.FuncGetXMLString(BRValid(1), ColnEntVar, Resultset, _CControl, _ScrXmlSchema)
            ' FnIsValidBrId decides using the branch id, evBrId and the menu id; a false answer
            ' ends the call with status "0".
            BlnResult = ObjDALComm.FnIsValidBrId(strUniqueID, StrBrId, LOnQry, AcctType)
            If BlnResult = False Then
                rtn_result(0) = "0"
                rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Resultset, _CControl)
                Return rtn_result
            Else
                strPurp = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Purp")
                rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, _CControl)
                'Fetching input type and query from the configuration table
                ObjDalQry.ScrXmlSchema = _ScrXmlSchema
                ObjDalQry.ScrXmlCaption = _ScrXmlCaption
                ' The purpose stored in ds selects a configuration row; any status other than "-1"
                ' from FnSAM_SelPurp leads to status "2" further down.
                EnqRtnVal = ObjDalQry.FnSAM_SelPurp(strUniqueID, rtn_result)
                objXMLMsg.FuncGetXMLString(EnqRtnVal(1), ColnEntVar, Resultset, _CControl, _ScrXmlSchema)
                If EnqRtnVal(0) = "-1" Then
                    ' Row 0 of the reply gives Query and InputType, and InputType picks how the
                    ' query is run.
                    strInpType = Resultset.Tables(0).Rows(0)("InputType")
                    strQry = Resultset.Tables(0).Rows(0)("Query")
                    'Resolving the parameter and value here
                    If strInpType = "S" Then
                        Params.Add("@p_BrId")
                        Values.Add(StrBrId)
                        ' Input type S runs through FnSAM_ExecSP with XML rebuilt from the
                        ' configuration reply; a "-1" reply gives status "-1", and anything else
                        ' gives "0".
                        rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Resultset, _CControl)

                        ValRtnVal = ObjDalQry.FnSAM_ExecSP(strUniqueID, rtn_result)
                        objXMLMsg.FuncGetXMLString(ValRtnVal(1), ColnEntVar, Resultset, _CControl, _ScrXmlSchema)
                        If ValRtnVal(0) = "-1" Then
                            rtn_result(0) = "-1"
                        Else
                            rtn_result(0) = "0"
                        End If
                    End If

                    ' Input type Q goes through FnSAM_ExecQryVw with the same status mapping.
                    If strInpType = "Q" Then
                        rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Resultset, _CControl)
                        ValRtnVal = ObjDalQry.FnSAM_ExecQryVw(strUniqueID, rtn_result)
                        objXMLMsg.FuncGetXMLString(ValRtnVal(1), ColnEntVar, Resultset, _CControl, _ScrXmlSchema)
                        If ValRtnVal(0) = "-1" Then
                            rtn_result(0) = "-1"
                        Else
                            rtn_result(0) = "0"
                        End If

                    End If
                    ' Input type V also goes through FnSAM_ExecQryVw. For an input type other than
                    ' S, Q or V, none of these blocks runs, element 0 stays Nothing, and the final
                    ' rebuild returns the XML without a status.
                    If strInpType = "V" Then
                        rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Resultset, _CControl)
                        strQry = "SELECT * FROM " & strQry
                        ValRtnVal = ObjDalQry.FnSAM_ExecQryVw(strUniqueID, rtn_result)
                        objXMLMsg.FuncGetXMLString(ValRtnVal(1), ColnEntVar, Resultset, _CControl, _ScrXmlSchema)
                        If ValRtnVal(0) = "-1" Then
                            rtn_result(0) = "-1"
                        Else
                            rtn_result(0) = "0"
                        End If


                    End If

                Else

                    ' Status "2" means FnSAM_SelPurp gave no usable configuration for the purpose;
                    ' the reply XML is still returned.
                    rtn_result(0) = "2"
                End If
                If rtn_result(0) = "1" Then
                    strRtnValue = "<NewDataSet></NewDataSet>"
                    ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = strRtnValue
                    _CControl = objXMLMsg.FuncAppendMessage(_CControl, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
                    rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, _CControl)
                    Return rtn_result
                ElseIf rtn_result(0) = "2" Then

                ElseIf rtn_result(0) = "-1" Then
                    ' On success, the Result column of the execution reply is copied into the
                    ' control row of ds.
                    ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = Resultset.Tables("TBLCONTROLDEF").Rows(0).Item("Result")
                End If
                ' The returned XML comes from Resultset, the last DAL reply parsed, together with
                ' _CControl.
                rtn_result(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Resultset, _CControl)
                Return rtn_result
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


#Region "Fn_sCSHSelCashierName"

    '@Fn_sCSHSelCashierName
    Public Function Fn_sCSHSelCashierName(ByVal strUniqueID As String, ByVal strCashierID As String) As String
        ' Cashier name lookup; an empty or Nothing answer becomes "0".
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sCSHSelCashierName(strUniqueID, strCashierID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Fn_LON_sSelCustName"

    '@Fn_LON_sSelCustName
    Public Function Fn_LON_sSelCustName(ByVal strUniqueID As String, ByVal strLnNo As String) As String
        ' Customer name by loan number, or "0" when none is found.
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_LON_sSelCustName(strUniqueID, strLnNo)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Fn_SAM_sSelCustName"

    '@Fn_sSAM_SelCustName
    Public Function Fn_sSelCustName(ByVal strUniqueID As String, ByVal strCustID As String) As String
        ' Customer name by customer id, or "0" when none is found.
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sSelCustName(strUniqueID, strCustID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Fn_SAM_sSelChkACNo"

    '@Fn_sSAM_SelChkACNo ,Added scalar function fn_SAM_SelAcctId

    Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcNo As String) As String
        ' Passes branch, product and account number to Fn_SAM_sSelAcctID; an empty reply becomes
        ' "0".
        Try
            strRtnValue = objDALBsnVal.Fn_SAM_sSelAcctID(strUniqueID, strBrID, strPrdID, strAcNo)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
End Class
End Namespace
