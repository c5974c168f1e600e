' Validates the date range and amount range of a transaction enquiry held in a screen XML message.
' FnFieldValidation unpacks the XML into entity collections, a dataset and a message string. For
' each range whose lower end exceeds its upper end, it appends a V004 validation message. It then
' packs everything back into XML for the caller. The field captions inside those messages are read
' from the schema set through ScrXmlCaption, so that property is set before validating.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Globalization
Imports System.Configuration.ConfigurationManager
Imports TTDataAccess
Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.CBS_Config


Public Class BL_TxnEnquiry
    Dim dsOM, DsRes As DataSet
    Dim ColnEntVar() As Collection
    Dim strLang As String = "en-US"
    Dim XMLSchema, StrErrMsg, strBusnDt As String
    ''' <summary>
    ''' StrLclRet is what FnFieldValidation returns: element 0 is "0" after a failed range check and
    ''' "-1" otherwise, and element 1 is the rebuilt XML.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Private _ScrXmlSchema As String
    Dim ScrCaptnSchema As String
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objTTDepr As New StrManip
    Dim objXMLMsg As New clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region "Function - FnFieldValidation"
    Public Function FnFieldValidation(ByVal XMLstr As String, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal LowerAmt As Double, ByVal HigherAmt As Double) As String()

        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, "")
            Dim strBusnDt As String

            ' DATE VALIDATION

            If EndDate <> CDate("1/1/1900") Then 'EndDate has been passed
                ' An EndDate of 1 Jan 1900 means no end date was given and skips this check; a
                ' start one day after the end fails and adds V004 with the end and start captions,
                ' in that order, as its parameters.
                If StartDate > EndDate Then 'Throwing Error Since Start Date cannot be greater than End Date
                    StrLclRet(0) = "0"
                    strBusnDt = FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "EndDt") & "|" & FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "StrtDt")
                    strBusnDt = FnAssgnMsgParam(strBusnDt, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "VALIDATION", strBusnDt, "")
                    StrLclRet(1) = StrErrMsg
                End If
            End If

            ' A HigherAmt of zero means no upper amount and skips the check; LowerAmt 500 with
            ' HigherAmt 100 fails, while equal amounts pass.
            If HigherAmt <> 0.0 Then 'insert validation for max amount greater than 0
                If LowerAmt > HigherAmt Then 'Throwing Error Since Amount From cannot be greater than Amount To
                    StrLclRet(0) = "0"
                    strBusnDt = FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "UpAmt") & "|" & FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "LowAmt")
                    strBusnDt = FnAssgnMsgParam(strBusnDt, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "VALIDATION", strBusnDt, "")
                    StrLclRet(1) = StrErrMsg
                End If
            End If

            ' A failed check from either block leaves "0" in place; otherwise the status becomes
            ' "-1".
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' The XML is rebuilt with the accumulated messages, replacing the bare message string
            ' that the checks above stored in element 1.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet

        Catch

            Throw

        End Try


    End Function
#End Region
    '''~*** Property Procedures Starts From Here ~MIG_CODE
    Public Property ScrXmlCaption() As String
        Get

            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property


    '''~*** Property Procedures Starts From Here ~MIG_CODE
    Public Property ScrXmlSchema() As String
        Get

            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


End Class
