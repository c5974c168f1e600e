' Runs the P&L ledger posting as an end-of-day task and records its progress in the task status
' log. FnPLEODTask opens a read-committed transaction keyed by the unique id, logs "Started",
' calls FnPLPosting, then logs "Completed" and commits, or logs "Failed" and rolls back.
' FnPLPosting reads the branch's ledger rows through FnPL_GetLdgrDetl and makes two copies of the
' resulting DataSet. From these it builds a nested ledger XML (FnSetPLLdgrPost), a
' transaction-details XML (FnSetPLFASPost) and a header XML, then hands all three to the
' institution ledger posting routine. The value date is kept in the shared StrBusnsDt field and
' serves as the business date in both the log rows and the header.
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess

Partial Public Class ClsPLPosting


    Private objTdll As New StrManip
    Private objTxn As New DAComCon
    Private strConn As String


    Private strUnqID As String
    Private ScrCaptnSchema As String
    Dim StrErrMsg As String
    Private strMnuID As String
    Private strUsrID As String
    Private strLogDt As String
    Private strLang As String
    ''' <summary>
    ''' Set from the value date by FnPLEODTask and FnPLPosting before each use; it becomes BusnDt
    ''' and CrtdDt in the header XML and the business date of every status row.
    ''' </summary>
    Private StrBusnsDt As String
    Dim ObjILP As New clsInstLdgrPosting
    Dim objTskSc As New clsTaskStatusUpdation

    Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a string array whose element 0 is "-1" on success with an empty element 1, or "0"
    ''' with "P&amp;L Not Completed" in element 1; exceptions are caught here, logged with their
    ''' message, and rolled back rather than rethrown.
    ''' </summary>
    Public Function FnPLEODTask(ByVal UniqueId As String, ByVal LoginID As String, ByVal ValueDt As String, ByVal BrId As String, ByVal AllowOverride As String) As String()
        Dim objTxn1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim TransStatus As Boolean
        Dim Err As Exception
        Try
            TransStatus = True
            Dim StrData(2) As String

            ' Commit and rollback below are keyed by this same UniqueId, which is also passed down
            ' to every data-access call in FnPLPosting.
            objTxn1.FuncBeginTransaction(UniqueId, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.DACXactReadComm)

            StrBusnsDt = ValueDt
            ' The parameter names and their values are pipe-joined in the same order, so each name
            ' lines up with its value.
            objTskSc.FnInsertTaskStatus("", "PLPosting", "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId & "|" & LoginID & "|" & ValueDt & "|" & BrId & "|" & AllowOverride, 0, 0, StrBusnsDt, "Started", "", LoginID)
            ' This replaces the three-element array with whatever FnPLPosting returns; when no
            ' ledger entry is posted, element 0 is "0" or Nothing, so the task is logged as Failed
            ' and rolled back.
            StrData = FnPLPosting(UniqueId, LoginID, ValueDt, BrId, AllowOverride)

            If StrData(0) = "-1" Then
                objTskSc.FnInsertTaskStatus("", "PLPosting", "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId & "|" & LoginID & "|" & ValueDt & "|" & BrId & "|" & AllowOverride, 0, 0, StrBusnsDt, "Completed", "", LoginID)
                objTxn1.FuncCommitTransaction(UniqueId)
                ' Overwrites the posting routine's result so callers see only the success code and
                ' an empty message.
                StrData(0) = "-1"
                StrData(1) = ""
            Else
                objTskSc.FnInsertTaskStatus("", "PLPosting", "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId & "|" & LoginID & "|" & ValueDt & "|" & BrId & "|" & AllowOverride, 0, 0, StrBusnsDt, "Failed", "", LoginID)
                objTxn1.FuncRollbackTransaction(UniqueId)
                StrData(0) = "0"
                StrData(1) = "P&L Not Completed"
            End If
            Return StrData
        Catch Err
            objTskSc.FnInsertTaskStatus("", "PLPosting", "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId & "|" & LoginID & "|" & ValueDt & "|" & BrId & "|" & AllowOverride, 0, 0, StrBusnsDt, "Failed - " & Err.Message, "", LoginID)
            objTxn1.FuncRollbackTransaction(UniqueId)
            Return New String() {"0", "P&L Not Completed", ""}
        End Try

    End Function
    ''' <summary>
    ''' No return type is declared, so the String array comes back as Object; FnPLEODTask assigns it
    ''' to a String array.
    ''' </summary>
    Private Function FnPLPosting(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal AllowOverride As String)
        Dim LdgrDS As New DataSet
        Dim FASLdgr As New DataSet
        Dim LdgrHdr As New DataSet
        Dim FASHdr As New DataSet
        Dim LdgrPosFlg As String = ""
        Dim ExchRate As Double
        Dim TxnHdrDtls As String
        Dim LdgrStr As String
        Dim FASLdgrStr As String
        Dim ReturnValue, FASReturnValue, RetStr(), PostRetStr() As String
        Dim ErrStr As String
        Try
            ReDim RetStr(2)
            ReDim PostRetStr(4)
            StrBusnsDt = ValueDt
            RetStr = FnPL_GetLdgrDetl(strUnqID, ValueDt, StrLoginID, StrBrID)
            If (RetStr(0) = "-1") Then
                LdgrDS = objTdll.FnXMLToDS(RetStr(1), "")
                ' Separate copies are required because each builder removes tables from the
                ' DataSet it receives: FASLdgr ends up with HeaderLdgr and DetailLdgr, and FASHdr
                ' keeps only TransactionDetails.
                FASLdgr = LdgrDS.Copy
                FASHdr = LdgrDS.Copy
                LdgrStr = FnSetPLLdgrPost(FASLdgr)
                FASLdgrStr = FnSetPLFASPost(FASHdr)
                TxnHdrDtls = "<NewDataSet>"
                TxnHdrDtls += "<BrID>" & StrBrID & "</BrID>"
                TxnHdrDtls += "<BusnDt>" & StrBusnsDt & "</BusnDt>"
                TxnHdrDtls += "<CrtdBy>" & strUsrID & "</CrtdBy>"
                TxnHdrDtls += "<CrtdDt>" & StrBusnsDt & "</CrtdDt>"
                ' Table 0 here is HeaderLdgr, since TransactionDetails was removed from FASLdgr
                ' above; it has at least one row, because FnPL_GetLdgrDetl returns "0" for an
                ' empty header.
                TxnHdrDtls = TxnHdrDtls + "<FASTxnID>" + FASLdgr.Tables(0).Rows(0).Item("InsGrpID") + "</FASTxnID>"
                TxnHdrDtls += "</NewDataSet>"
                ' Strips line breaks, form feeds and tabs so each XML argument is passed as one
                ' line; the second vbCrLf replace finds nothing left after vbCr and vbLf are
                ' removed.
                LdgrStr = LdgrStr.Replace(vbCrLf, "")
                LdgrStr = LdgrStr.Replace(vbCr, "")
                LdgrStr = LdgrStr.Replace(vbLf, "")
                LdgrStr = LdgrStr.Replace(vbCrLf, "")
                LdgrStr = LdgrStr.Replace(ChrW(12), "")
                LdgrStr = LdgrStr.Replace(vbTab, "")

                FASLdgrStr = FASLdgrStr.Replace(vbCrLf, "")
                FASLdgrStr = FASLdgrStr.Replace(vbCr, "")
                FASLdgrStr = FASLdgrStr.Replace(vbLf, "")
                FASLdgrStr = FASLdgrStr.Replace(vbCrLf, "")
                FASLdgrStr = FASLdgrStr.Replace(ChrW(12), "")

                FASLdgrStr = FASLdgrStr.Replace(vbTab, "")
                TxnHdrDtls = TxnHdrDtls.Replace(vbCrLf, "")
                TxnHdrDtls = TxnHdrDtls.Replace(vbCr, "")
                TxnHdrDtls = TxnHdrDtls.Replace(vbLf, "")
                TxnHdrDtls = TxnHdrDtls.Replace(vbCrLf, "")
                TxnHdrDtls = TxnHdrDtls.Replace(ChrW(12), "")

                TxnHdrDtls = TxnHdrDtls.Replace(vbTab, "")
                ' When the ledger XML is empty, no posting happens and PostRetStr keeps the five
                ' Nothing elements from the ReDim.
                If (LdgrStr.ToString <> "") Then
                    PostRetStr = ObjILP.FnInsertInstLdgrEntry(strUnqID, LdgrStr, "", FASLdgrStr, TxnHdrDtls, "SEI", strLang, StrErrMsg, True, "", Nothing)
                End If
            Else
                PostRetStr(0) = "0"
            End If
            Return PostRetStr
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnSetPLFASPost(ByVal FASLdgr As DataSet) As String
        Dim FASLdgrStr As String
        Try

            ' Removing both ledger tables leaves only TransactionDetails to be written out in
            ' attribute form.
            FASLdgr.Tables.Remove("HeaderLdgr")
            FASLdgr.Tables.Remove("DetailLdgr")
            FASLdgrStr = objTdll.FnXMLInAttrFrmt(FASLdgr)

            FASLdgrStr = FASLdgrStr.Replace(vbCrLf, "")
            FASLdgrStr = FASLdgrStr.Replace(vbCr, "")
            FASLdgrStr = FASLdgrStr.Replace(vbLf, "")
            Return FASLdgrStr
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnSetPLLdgrPost(ByVal DsLdgr As DataSet) As String
        Dim ColMasDtRel As DataRelation
        Dim Strb As New StringBuilder
        Dim DsObjLdgr As New DataSet
        Try
            ' After this removal, table 0 is HeaderLdgr and table 1 is DetailLdgr; the nested
            ' TxnID relation writes each header's detail rows inside that header element.
            DsLdgr.Tables.Remove("TransactionDetails")
            ColMasDtRel = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("TxnID"), DsLdgr.Tables(1).Columns("TxnID"))
            ColMasDtRel.Nested = True
            Strb.Append(objTdll.FnXMLInAttrFrmt(DsLdgr))
            Strb.Replace(vbCrLf, "")
            Strb.Replace(vbCr, "")
            Strb.Replace(vbLf, "")
            Strb.Replace(vbCrLf, "")
            ' For example, "<NewDataSet><HeaderLdgr …>…</HeaderLdgr></NewDataSet>" becomes
            ' "<Ledger><NewDataSet><HeaderLdgr …>…</NewDataSet></Ledger>", so every header gets
            ' its own Ledger wrapper.
            Strb = Strb.Replace("<NewDataSet>", "")
            Strb = Strb.Replace("</NewDataSet>", "")
            Strb = Strb.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
            Strb = Strb.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            ' Every start tag whose text ends in a quote followed by ">" is rewritten in
            ' self-closing form.
            Strb = Strb.Replace(""">", """ />")
            Return Strb.ToString
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The P&amp;L ledger entries of the branch for the value date (PL_sGetLdgrDetl): "-1" and the
    ''' XML of its HeaderLdgr, DetailLdgr and TransactionDetails rows, or "0" when there is nothing
    ''' to transfer.
    ''' </summary>
    Private Function FnPL_GetLdgrDetl(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String) As String()
        ' The stored procedure takes its arguments by position: value date, login, then branch.
        Dim colParam As New Collection
        colParam.Add(ValueDt)
        colParam.Add(StrLoginID)
        colParam.Add(StrBrID)
        Dim ds As DataSet = objTxn.FuncSPRtnDS(strUnqID, "PL_sGetLdgrDetl", colParam)
        If ds.Tables.Count < 3 OrElse ds.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        ' These names become the element names in GetXml and are the names the builder methods
        ' remove tables by.
        ds.Tables(0).TableName = "HeaderLdgr"
        ds.Tables(1).TableName = "DetailLdgr"
        ds.Tables(2).TableName = "TransactionDetails"
        Return New String() {"-1", ds.GetXml(), ""}
    End Function
End Class
