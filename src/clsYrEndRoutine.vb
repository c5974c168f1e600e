Imports TTDataAccess.FRW
Imports System.Data.OleDb
Imports System.Xml
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.SAM

Partial Public Class clsYrEndRoutine


    Private p_Result As Integer
    Dim intResult As Integer
    Dim strUnqID As String
    Dim StrErrMsg As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' strLang goes to FnInsertInstLdgrEntry with every posting. dsOM and colParam are overwritten
    ''' by each FnAccruPost call.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsOM As New DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    'BS DLL Class
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjInstLdgr As New clsInstLdgrPosting
    Dim objTskSc As New clsTaskStatusUpdation

    ''' <summary>
    ''' Runs the whole accrual posting in one transaction opened on objTxn. It logs Started, posts
    ''' according to Purpose (case-insensitive), then logs Completed and commits when slot 0 is
    ''' "-1", or logs Failed and rolls back otherwise. A Purpose matching neither branch, such as
    ''' "ODREVERSAL", leaves strRetMsg as its new empty array, so slot 0 is Nothing and the task
    ''' ends as Failed.
    ''' </summary>
    Public Function FnAccruEODTask(ByVal UniqueId As String, ByVal BrID As String, ByVal Busndt As String, ByVal LoginId As String, ByVal Purpose As String) As String()
        Try
            Dim ErrFlg As Boolean = True
            Dim strRetMsg(2) As String
            objTxn.FuncBeginTransaction(UniqueId, DAComCon.UdtTransactionLevel.CursorLib)

            ' The task record lists the argument names and their values in the same pipe-separated
            ' order; for example, BrID sits second in both strings.
            objTskSc.FnInsertTaskStatus("", "AccruPosting", "PRD", "UniqueId|BrID|Busndt|LoginId|Purpose", UniqueId & "|" & BrID & "|" & Busndt & "|" & LoginId & "|" & Purpose, 0, 0, Busndt, "Started", "", LoginId)
            If UCase(Purpose) = "ACCRUPROPOSAL" Or UCase(Purpose) = "ODPROPOSAL" Then
                strRetMsg = FNAccruProposalPost(UniqueId, BrID, Busndt, LoginId, Purpose)
            ElseIf UCase(Purpose) = "ACCRUREVERSAL" Then
                strRetMsg = FNAccruReversalPost(UniqueId, BrID, Busndt, LoginId, Purpose)
            End If

            If strRetMsg(0) = "-1" Then
                objTskSc.FnInsertTaskStatus("", "AccruPosting", "PRD", "UniqueId|BrID|Busndt|LoginId|Purpose", UniqueId & "|" & BrID & "|" & Busndt & "|" & LoginId & "|" & Purpose, 0, 0, Busndt, "Completed", "", LoginId)
                objTxn.FuncCommitTransaction(UniqueId)
                ' The result is replaced by a fixed "-1" and an empty message, so any text the
                ' posting returned is not passed on.
                strRetMsg(0) = "-1"
                strRetMsg(1) = ""
            Else
                objTskSc.FnInsertTaskStatus("", "AccruPosting", "PRD", "UniqueId|BrID|Busndt|LoginId|Purpose", UniqueId & "|" & BrID & "|" & Busndt & "|" & LoginId & "|" & Purpose, 0, 0, Busndt, "Failed", "", LoginId)
                objTxn.FuncRollbackTransaction(UniqueId)
                strRetMsg(0) = "0"
                strRetMsg(1) = "AccruPosting Not Completed"
            End If
            FnAccruEODTask = strRetMsg
        Catch ex As Exception
            objTskSc.FnInsertTaskStatus("", "AccruPosting", "PRD", "UniqueId|BrID|Busndt|LoginId|Purpose", UniqueId & "|" & BrID & "|" & Busndt & "|" & LoginId & "|" & Purpose, 0, 0, Busndt, "Failed", "", LoginId)
            objTxn.FuncRollbackTransaction(UniqueId)
            FnAccruEODTask = New String() {"0", "AccruPosting Not Completed", ""}
        End Try

    End Function

    ''' <summary>
    ''' Turns the header and detail tables into ledger XML. Table 2 is dropped, and the nested
    ''' relation on HdrUnqID places each detail row inside its header row. The argument is changed
    ''' in place, which is why FnAccruPost passes a copy.
    ''' </summary>
    Public Function FnSetLdgrPost(ByVal DsLdgr As DataSet) As String

        Dim datarel As DataRelation
        Dim dsNEW As New DataSet
        DsLdgr.Tables(0).TableName = "HeaderLdgr"
        DsLdgr.Tables(1).TableName = "DetailLdgr"
        DsLdgr.Tables.Remove(DsLdgr.Tables(2))
        datarel = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("HdrUnqID"), DsLdgr.Tables(1).Columns("HdrUnqID"))
        datarel.Nested = True
        Dim strXmlLdgr As String = objTTDepr.FnXMLInAttrFrmt(DsLdgr)
        ' Line breaks are stripped: CRLF pairs first, then any lone CR or LF.
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(13) & Char.ConvertFromUtf32(10), "")
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(13), "")
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(10), "")
        ' After the outer NewDataSet wrapper is removed, each HeaderLdgr element gets its own
        ' Ledger and NewDataSet wrapper.
        strXmlLdgr = strXmlLdgr.Replace("<NewDataSet>", "")
        strXmlLdgr = strXmlLdgr.Replace("</NewDataSet>", "")
        strXmlLdgr = strXmlLdgr.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
        strXmlLdgr = strXmlLdgr.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
        ' Every closing quote directly followed by > becomes quote, space, />; for example,
        ' <DetailLdgr Amt="5"> turns into <DetailLdgr Amt="5" />.
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(34) & ">", Char.ConvertFromUtf32(34) & " />")
        Return strXmlLdgr
    End Function
    ''' <summary>
    ''' Keeps only the third table, renamed TransactionDetails, and returns it as attribute-format
    ''' XML without line breaks. Tables are removed from a copy, by the names just assigned, but the
    ''' renames also apply to the argument.
    ''' </summary>
    Public Function FnSetFASPost(ByVal FASLdgr As DataSet) As String

        Dim dsNEW As New DataSet
        FASLdgr.Tables(0).TableName = "HeaderLdgr"
        FASLdgr.Tables(1).TableName = "DetailLdgr"
        FASLdgr.Tables(2).TableName = "TransactionDetails"
        dsNEW = FASLdgr.Copy()
        dsNEW.Tables.Remove(FASLdgr.Tables(0).TableName)
        dsNEW.Tables.Remove(FASLdgr.Tables(1).TableName)
        Dim strXmlLdgr As String = objTTDepr.FnXMLInAttrFrmt(dsNEW)
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(13) & Char.ConvertFromUtf32(10), "")
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(13), "")
        strXmlLdgr = strXmlLdgr.Replace(Char.ConvertFromUtf32(10), "")
        Return strXmlLdgr
    End Function

    ''' <summary>
    ''' Posts the interest accrued on the branch's accounts up to Busndt, or the overdue interest
    ''' (Purpose ODPROPOSAL), as proposed by IRC_sAccruProposal.
    ''' </summary>
    Private Function FNAccruProposalPost(ByVal UniqueId As String, ByVal BrID As String, ByVal Busndt As String, ByVal LoginId As String, ByVal Purpose As String) As String()
        Return FnAccruPost(UniqueId, "IRC_sAccruProposal", BrID, Busndt, LoginId, Purpose)
    End Function

    ''' <summary>
    ''' Posts the reversal of the branch's accruals (IRC_sAccruReversal).
    ''' </summary>
    Private Function FNAccruReversalPost(ByVal UniqueId As String, ByVal BrID As String, ByVal Busndt As String, ByVal LoginId As String, ByVal Purpose As String) As String()
        Return FnAccruPost(UniqueId, "IRC_sAccruReversal", BrID, Busndt, LoginId, Purpose)
    End Function

    ''' <summary>
    ''' Runs an accrual procedure, which returns the header, detail and transaction-detail rows to
    ''' post, and posts them through FnSetLdgrPost and FnSetFASPost: "-1", or "0" when there is
    ''' nothing to post or the posting fails.
    ''' </summary>
    Private Function FnAccruPost(ByVal UniqueId As String, ByVal strSPName As String, ByVal BrID As String, ByVal Busndt As String, ByVal LoginId As String, ByVal Purpose As String) As String()
        colParam = New Collection
        colParam.Add(BrID)
        colParam.Add(Busndt)
        colParam.Add(LoginId)
        colParam.Add(Purpose)
        dsOM = objTxn.FuncSPRtnDS(UniqueId, strSPName, colParam)
        ' Fewer than three tables, or no header row, means there is nothing to post; the "0" makes
        ' FnAccruEODTask roll back.
        If dsOM.Tables.Count < 3 OrElse dsOM.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        ' Busndt fills both BusnDt and CrtdDt, and the FAS transaction id is the InsGrpID of the
        ' first header row only.
        Dim strTxnDtls As String = "<NewDataSet><BrID>" & BrID & "</BrID><BusnDt>" & Busndt & "</BusnDt><CrtdBy>" & LoginId & "</CrtdBy><CrtdDt>" & Busndt & "</CrtdDt><FASTxnID>" & dsOM.Tables(0).Rows(0)("InsGrpID") & "</FASTxnID></NewDataSet>"
        ' Each XML builder gets its own copy of dsOM because both rename or remove tables on the
        ' DataSet they receive.
        Return ObjInstLdgr.FnInsertInstLdgrEntry(UniqueId, FnSetLdgrPost(dsOM.Copy()), "", FnSetFASPost(dsOM.Copy()), strTxnDtls, "SEI", strLang, StrErrMsg, True)
    End Function
End Class
