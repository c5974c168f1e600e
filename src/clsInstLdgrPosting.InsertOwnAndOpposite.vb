' Posts an instrument ledger entry and its opposite entry as a pair, then commits both together.
' The own ledger XML is split into header and detail datasets and inserted first. Its returned
' ledger and accounting XML are kept in class fields, and the opposite entry is stamped with the
' own group ID and serial number before it is inserted. Both results are then posted in one call,
' followed by an accounting voucher insert, a transaction ID update and, for inter-branch
' operations, a register insert, with string status codes where "0" marks failure and "-1"
' success.
Imports THEMEPROCBS.Biz
Imports THEMEPROCBS.Biz.clsBO
Imports TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.FAS
Imports WELNONOFRW.FRW.TTDeveloper

Partial Public Class clsInstLdgrPosting

#Region "Variable Declaration"



#End Region

#Region "Function FnInsertInstLdgrEntry - Purpose: Insert in Instrument Ledger Entry Master Table"

    ' -------------------------------------------------------------
    ' < Function Name="FnInsertInstLdgrEntry">
    ' Purpose- Insert in Instrument Ledger Entry Master Table 
    ' </Function>
    ' --------------------------------------------------------------

    Public Function FnInsertInstLdgrEntry(ByVal strUnqID As String, ByVal OwnLdgrXml As String, _
                                            ByVal OppLdgrXml As String, ByVal strMnuId As String, _
                                            ByVal strPurp As String) As String()
        Try

            Dim StrRtnMsgXml As String
            Dim StrRBOP As String
            Dim DmL As DataSet
            Dim Rst(2) As String

            DmL = New DataSet
            DsHdr = New DataSet
            DsDet = New DataSet

            ' Both halves come from one parsed dataset: the header copy keeps only HeaderLdgr and
            ' the detail copy keeps only DetailLdgr.
            DmL = objTdll.FnXMLToDS(OwnLdgrXml, "")
            DsHdr = DmL.Copy
            DsDet = DmL.Copy
            DsHdr.Tables.Remove("DetailLdgr")
            DsDet.Tables.Remove("HeaderLdgr")
            ' The own header is the business row whose contra operation (AOprtnID) the IBT
            ' check below reads.
            DsBO = DsHdr.Copy

            ' Branch, business date, creator and log date are read from the first header row and
            ' reused later for the voucher insert, so an empty header table fails here.
            strBrID = DsHdr.Tables(0).Rows(0)("BrID")
            strBrDate = DsHdr.Tables(0).Rows(0)("BusnsDt")
            strCrtdBy = DsHdr.Tables(0).Rows(0)("CrtdBy")
            strLogDt = DsHdr.Tables(0).Rows(0)("CrtdDt")

            intInsGrpID = DsHdr.Tables(0).Rows(0)("InsGrpID")
            intInsGrpSlNo = DsDet.Tables(0).Rows(0)("InsGrpSlNo")
            ' Any status other than "0" counts as success; element 1 holds message XML containing
            ' a Ledger tag, and element 2 holds the accounting XML.
            Rst = FnCallInsLdgrDetl(strUnqID, DsHdr, DsDet, strMnuId, False)

            If Rst(0) <> "0" Then
                StrRtnMsgXml = Rst(1)

                DsHdr = objTdll.FnXMLToDS(clsXMLMessage.GetTagValue(StrRtnMsgXml, "Ledger"), "")
                strFASTxnID = DsHdr.Tables("HeaderLdgr").Rows(0)("FASTxnID")
                strFASXML = Rst(2)
                ' DsML keeps the own ledger result so the IBT register can be framed from it
                ' later.
                DsML = DsHdr

                DmL = objTdll.FnXMLToDS(OppLdgrXml, "")
                DsHdr = DmL.Copy
                DsDet = DmL.Copy
                DsHdr.Tables.Remove("DetailLdgr")
                DsDet.Tables.Remove("HeaderLdgr")

                ' Links the opposite entry to the own entry by writing the own group ID and serial
                ' number into its first header row.
                FnAssignToDS(DsHdr, "MnLdgrInsGrpID", intInsGrpID, 1, "N")
                FnAssignToDS(DsHdr, "MnLdgrInsGrpSlNo", intInsGrpSlNo, 1, "N")


                Rst = FnCallInsLdgrDetl(strUnqID, DsHdr, DsDet, strMnuId, False)
                ' StrRst keeps the opposite result so its Ledger XML can be read in the IBT step.
                StrRst = Rst
            End If

            ' If either side failed, its failure is returned here.
            If Rst(0) <> "0" Then
                StrRtnMsgXml = StrRtnMsgXml + Rst(1)
                strFASXML = strFASXML + Rst(2)
            Else
                StrRtnILP(0) = Rst(0)
                StrRtnILP(1) = Rst(1)
                Return StrRtnILP
            End If

            If StrRtnMsgXml <> "" Then

                ' Both ledger results are wrapped under one root so they post in a single call,
                ' with the empty HeaderLdgr template passed alongside.
                StrRtnMsgXml = "<NewLdgrDS>" + StrRtnMsgXml + "</NewLdgrDS>"
                StrRBOP = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"
                StrRet = FnSAM_sInstLdgrPost(strUnqID, StrRtnMsgXml, StrRBOP, True)

                ' A "0" result only appends a localized BRExceptions message, and the voucher step
                ' below runs only on "-1".
                If StrRet(0) = "0" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrRet(1), "BRExceptions", objTdll.FNReadResource(StrRet(1), strLang, "MSG"), "")
                End If

            End If

            If StrRet(0) = "-1" And strFASXML <> "" Then
                strFASXML = "<NewDataSet>" + strFASXML + "</NewDataSet>"

                ' If the voucher insert fails with "0", the transaction ID update is skipped, and
                ' because StrRet stays "0" the IBT register insert is skipped as well.
                StrRet = objFAS.FuncInsertVoucherEntry(strUnqID, strBrID, strBrDate, strFASXML, strCrtdBy, strLogDt, strFASTxnID)
                If StrRet(0) = "0" Then
                    StrErrMsg = StrRet(1)
                Else
                    StrRet = FnSAM_sILFASTxnID_UPD(strUnqID, strFASXML, intInsGrpID, strBrDate, strFASTxnID)
                End If


                ' The register step needs both an IBT operation on the own header's AOprtnID and
                ' strAppTag equal to "Y".
                If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("AOprtnID")) And strAppTag = "Y" Then

                    DsOppML = New DataSet
                    DsOppML = objTdll.FnXMLToDS(clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")

                    FnFrameIBTRegister(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)

                    'Insert in Register
                    If StrRet(0) = "-1" Then StrRet = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "Y")

                End If

            End If

            ' On success the caller gets "-1" with the instrument group ID; otherwise it gets the
            ' last failing status and message.
            If StrRet(0) = "-1" Then
                StrRtnILP(0) = "-1"
                StrRtnILP(1) = intInsGrpID
            Else
                StrRtnILP(0) = StrRet(0)
                StrRtnILP(1) = StrRet(1)
            End If
            Return StrRtnILP


        Catch
            ' Exceptions are rethrown unchanged to the caller.
            Throw

        End Try
    End Function

#End Region


End Class
