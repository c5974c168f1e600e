' Validates a customer image request and checks whether the image already exists, taking XML in
' and returning XML. Each public function parses the XML into the instance's entity collection and
' dataset using ScrXmlSchema, reads the language and key values, runs DAL checks and appends
' localized messages to strerrmsg. It then rebuilds the XML with FuncSetXMLString. ScrXmlSchema
' and ScrXmlCaption must be set before either function is called.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports WELNONOFRW.FRW
Imports WELNONO.DALCommon
Imports System.Data
Imports TTSelector

Namespace BLCommon
Public Class BL_Image
    Dim _ScrXmlSchema As String
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim _ScrXmlCaption As String
    Private objDAL As New DAL_Image
    Dim colnEntVar() As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Element 0 holds the status and element 1 the response XML. Because these arrays are fields,
    ''' a status set by one call stays in place for the next call on the same instance.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' Table and field names passed to FnReadCaption, so the screen caption of the failing field
    ''' fills the message parameter.
    ''' </summary>
    Dim StrtblNm, StrFldNm, StrMsgParam, strerrmsg1 As String
    Dim StrCusId As String
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim StrPurpose As String
    Dim StrImageType As String

    ''' <summary>
    ''' Checks that the branch is valid for the operating branch and menu, then runs FunCusIDChk on
    ''' the customer. Either failure appends a V025 message naming the field and sets the status to
    ''' "0".
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            ' Each table read here must exist with at least one row. Otherwise the indexing throws
            ' and the Catch rethrows it.
            Dim strSamCnxnStr As String = ds.Tables("CUS_tCusMst").Rows(0)("BrId")
            StrCusId = ds.Tables("CUS_tCusMst").Rows(0)("CusID")
            StrPurpose = ds.Tables("CUS_tImgDetl").Rows(0)("Purpose")
            StrImageType = ds.Tables("CUS_tImgDetl").Rows(0)("ImgType")
            StrtblNm = "CUS_tCusMst"
            StrFldNm = "BrId"
            Dim ObjDAL_SamCommon As New DAL_SAMCommon
            Dim strMenuID As String = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            Dim strOprBrID As String = ds.Tables("TBLCONTROL").Rows(0)("OprBrID")
            Dim IsValRes As Boolean = ObjDAL_SamCommon.FnIsValidBrId(struniqueid, strSamCnxnStr, strOprBrID, strMenuID)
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
            StrtblNm = "CUS_tCusMst"
            StrFldNm = "CusID"
            ' This call replaces the whole local array, so only strerrmsg still holds the branch
            ' message.
            StrLclRet = objDAL.FunCusIDChk(struniqueid, StrCusId)
            If StrLclRet(0) = "0" Then
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            ' A status already "0" stays "0". Anything else, including an unset element, becomes
            ' "-1", so "-1" means no failure was recorded.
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

    ''' <summary>
    ''' When FunImgExist reports "-1", the existing image path is copied from the returned XML into
    ''' the request's CUS_tImgDetl row, and a V023 message naming the image type is appended. No Try
    ''' block wraps this function.
    ''' </summary>
    Public Function FnImgExists(ByVal struniqueid As String, ByVal strxml As String) As String()
        objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
        StrCusId = ds.Tables("CUS_tCusMst").Rows(0)("CusID")
        StrPurpose = ds.Tables("CUS_tImgDetl").Rows(0)("Purpose")
        StrImageType = ds.Tables("CUS_tImgDetl").Rows(0)("ImgType")

        StrtblNm = "CUS_tImgDetl"
        StrFldNm = "ImgType"

        StrLclRet = objDAL.FunImgExist(struniqueid, StrCusId, StrPurpose, StrImageType)
        If StrLclRet(0) = "-1" Then
            Dim objDS As New DataSet
            objDS = ObjTTdll.FnXMLToDS(StrLclRet(1), "")

            ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath") = objDS.Tables(0).Rows(0)("ImgPath")

            StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
            strerrmsg1 = ObjTTdll.FNReadResource("V023", strlang, "MSG")
            Dim strerrmsg2 As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerrmsg2, "")
            StrLclRet(1) = strerrmsg
            StrRet(0) = "-1"

        End If
        ' The status mirrors the DAL result. "0" passes through and any other value becomes "-1",
        ' so an existing image yields "-1".
        If StrLclRet(0) = "0" Then
            StrRet(0) = "0"
        Else
            StrRet(0) = "-1"
        End If
        StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
        Return StrRet


    End Function

    ''' <summary>
    ''' Caption XML that FnReadCaption uses to resolve field captions for messages.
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
    ''' Schema passed to FuncGetXMLString when the request XML is parsed.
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
