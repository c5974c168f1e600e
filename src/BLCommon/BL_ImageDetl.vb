' Validates the keys of an image-detail request: branch, product, account, customer, and an image
' check for that customer. The request XML is parsed into the instance's entity collection and
' dataset, and the keys are read from the first TBLCONTROL row. Each check runs against
' DAL_SAMCommon or DAL_ImageDetl and, on failure, appends a message to strerrmsg and sets the
' status to "0". The dataset and the collected messages are then rebuilt into XML. ScrXmlSchema
' and ScrXmlCaption must be set before FnKeyvaldtn runs.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports WELNONOFRW.FRW
Imports WELNONO.DALCommon
Imports System.Data
Imports TTSelector

Namespace BLCommon
Public Class BL_ImageDetl
    Dim _ScrXmlSchema As String
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim _ScrXmlCaption As String
    Private objDAL As New DAL_ImageDetl
    Dim colnEntVar() As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Element 0 is the status and element 1 the response XML. As fields, their values carry over
    ''' between calls on the same instance.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' Table and field names that select the caption inserted into each V025 message.
    ''' </summary>
    Dim StrtblNm, StrFldNm, StrMsgParam, strerrmsg1 As String
    Dim StrCusId As String
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim StrPurpose As String
    Dim StrImageType As String

    ''' <summary>
    ''' Runs the checks in a fixed order. A failure does not stop later checks, so every failing key
    ''' is reported in one response.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")

            ' TBLCONTROL and CUS_tImgDetl each need at least one row. A missing table or row
            ' throws, and the Catch rethrows it.
            Dim BrID As String = ds.Tables("TBLCONTROL").Rows(0)("BrID")
            Dim PrdID As String = ds.Tables("TBLCONTROL").Rows(0)("PrdID")
            Dim AcctID As String = ds.Tables("TBLCONTROL").Rows(0)("AcctID")
            StrCusId = ds.Tables("TBLCONTROL").Rows(0)("CusID")
            StrPurpose = ds.Tables("CUS_tImgDetl").Rows(0)("Purpose")
            StrImageType = ds.Tables("CUS_tImgDetl").Rows(0)("ImgType")
            StrtblNm = "TBLCONTROL"
            StrFldNm = "BrID"
            Dim ObjDAL_SamCommon As New DAL_SAMCommon
            Dim strMenuID As String = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            Dim strOprBrID As String = ds.Tables("TBLCONTROL").Rows(0)("OprBrId")
            ' Branch validity depends on the operating branch from TBLCONTROL and the menu ID from
            ' the session entities, as well as on the requested branch.
            Dim IsValRes As Boolean = ObjDAL_SamCommon.FnIsValidBrId(struniqueid, BrID, strOprBrID, strMenuID)
            If Not IsValRes Then
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            StrtblNm = ""
            StrFldNm = ""
            StrMsgParam = ""
            strerrmsg1 = ""
            StrtblNm = ""
            StrFldNm = ""
            StrtblNm = "TBLCONTROL"
            StrFldNm = "PrdID"
            ' An empty PrdID skips the product lookup, so no message is raised for it here.
            If Not PrdID = "" Then
                StrLclRet = objDAL.FunPrdIDChk(struniqueid, PrdID)
                If StrLclRet(0) = "0" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
            End If
            StrtblNm = ""
            StrFldNm = ""
            StrtblNm = "TBLCONTROL"
            StrFldNm = "AcctID"
            ' The account lookup needs branch, product and account together. If any of them is
            ' empty, the check is skipped.
            If Not BrID = "" And Not PrdID = "" And Not AcctID = "" Then
                StrLclRet = objDAL.FunAcctIDChk(struniqueid, BrID, PrdID, AcctID)
                If StrLclRet(0) = "0" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
            End If
            StrtblNm = ""
            StrFldNm = ""
            StrtblNm = "TBLCONTROL"
            StrFldNm = "CusID"
            ' The customer check runs unconditionally, even when CusID is empty.
            StrLclRet = objDAL.FunCusIDChk(struniqueid, StrCusId)
            If StrLclRet(0) = "0" Then
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            StrtblNm = "TBLCONTROL"
            StrFldNm = "CusID"
            ' A "0" from FunImgIDChk appends a V017 PROCESS message read straight from resources.
            ' Unlike the V025 validation messages, it has no field caption.
            StrLclRet = objDAL.FunImgIDChk(struniqueid, StrCusId)
            If StrLclRet(0) = "0" Then

                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            ' A "0" set by any failed check is kept. Otherwise the status becomes "-1", meaning no
            ' failure was recorded.
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function

    Public Function FnImgExists(ByVal struniqueid As String, ByVal strxml As String) As String()

    End Function

    ''' <summary>
    ''' Caption XML used by FnReadCaption to name the failing field.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Schema used by FuncGetXMLString to parse the request XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
