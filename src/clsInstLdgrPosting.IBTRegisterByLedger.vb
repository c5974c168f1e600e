' Builds one IBT register row from a ledger DataSet that holds HeaderLdgr and DetailLdgr tables,
' and hands it back as a string through the ByRef strIBTReg. All three functions follow the same
' path: FnInitIBTReg prepares dsIBT, one row is added and filled, an IBT number is fetched from
' objBnkSys unless the purpose is "RSAPP", and objTdll turns the DataSet into the output string.
' They rely on shared class state (StrRet, strIBTNo, strBusnDt, intInsGrpID, strMnuId, strLogDt,
' strUserID), so those must be set before a call. _INT and _CSH read row 0 of each ledger table,
' and _BRS reads row 1.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.DateTime
Imports WELNONOFRW.FRW
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Fills the register from row 0 of HeaderLdgr and DetailLdgr, with TxnAmt as the rounded total
    ''' of every detail Amount. Each table needs at least one row, or the Rows(0) reads throw.
    ''' </summary>
    Public Function FnFrameIBTRegister_INT(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, _
                                       ByRef strIBTXml As String, ByRef strIBTFAS As String, _
                                       ByRef strIBTReg As String, _
                                       ByVal strResApp As String, ByVal strPurp As String)
        Try
            Dim i_rows As Integer
            Dim dblTxnAmt As Double
            Dim dsIBT As DataSet
            Dim drwIBT As DataRow
            dsIBT = New DataSet
            '16//02//2017'
            Call FnInitIBTReg(dsIBT)
            ' The row is added to Rows before it is filled so that it belongs to the table
            ' serialised at the end; a row from NewRow that was never added would not be written
            ' out.
            drwIBT = dsIBT.Tables(0).NewRow
            dsIBT.Tables(0).Rows.Add(drwIBT)
            ' Rows.Count - 1 is the row just added, so every .Item assignment below writes into
            ' it.
            With dsIBT.Tables(0).Rows(dsIBT.Tables(0).Rows.Count - 1)

                ' Sums Amount over all detail rows. For example, 1200.5 and 300.257 give 1500.757,
                ' which is stored below as 1500.76. An empty table leaves the total at 0, and a
                ' DBNull Amount makes CType throw.
                For i_rows = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTxnAmt = dblTxnAmt + CType(DsMnLgr.Tables("DetailLdgr").Rows(i_rows).Item("Amount"), Double)
                Next

                ' For "RSAPP" no new number is fetched, so IBTNo takes whatever strIBTNo already
                ' holds in the class.
                If strPurp <> "RSAPP" Then
                    '16/02/2017'
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                    ' The code goes on only when StrRet(0) is "-1". FuncSetTxnID is then called
                    ' with StrRet(2) from the get call, and StrRet(1) becomes strIBTNo only if
                    ' that call also returns "-1". With any other code, strIBTNo keeps its earlier
                    ' value and no error is raised.
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                        If StrRet(0) = "-1" Then
                            strIBTNo = StrRet(1)
                        End If
                    End If
                End If
                .Item("IBTNo") = strIBTNo
                ' Header row 0 supplies ledger, product, account and operator. OprBrId takes the
                ' header AcctID, and OrgBrId, MainBrId and OppBrId all take the same BrID.
                .Item("OprBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("OrgTxnId") = intInsGrpID
                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                ' TxnAmt is the summed total rounded to two decimals.
                .Item("TxnAmt") = System.Math.Round(dblTxnAmt, 2)
                .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                ' The opposite side comes only from the first detail row, even when several detail
                ' rows were summed into TxnAmt.
                .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")
                .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")
                ' The row is written as already approved: OrgAppr and Approve are "Y", SendToEdit
                ' and Reject are "N", and the creator, approver and last approver are all
                ' strUserID at strLogDt.
                .Item("OrgAppr") = "Y"
                .Item("ResAppr") = strResApp
                ' BusnsDt is the shared strBusnDt, the same date passed to objBnkSys above.
                .Item("BusnsDt") = strBusnDt
                .Item("ResDt") = ""
                .Item("OrgMnuID") = strMnuId
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("LstModDt") = ""
                .Item("LstModBy") = ""
                .Item("ApprvdDt") = strLogDt
                .Item("ApprvdBy") = strUserID
                .Item("Approve") = "Y"
                .Item("SendToEdit") = "N"
                .Item("Reject") = "N"
                .Item("LstApprvdDt") = strLogDt
                .Item("LstApprvdBy") = strUserID
                .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")
            End With
            ' Serialises the whole dsIBT, including whatever FnInitIBTReg placed in it, into
            ' strIBTReg. The caller gets its result only through this ByRef string.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBT)

        Catch oExcp As Exception
            ' Rethrows the same exception with its stack intact, so failures from the ledger reads
            ' or objBnkSys reach the caller.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same flow as FnFrameIBTRegister_INT, but every ledger value comes from row 1 of
    ''' HeaderLdgr and DetailLdgr, so both tables need at least two rows.
    ''' </summary>
    Public Function FnFrameIBTRegister_BRS(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, _
                                      ByRef strIBTXml As String, ByRef strIBTFAS As String, _
                                      ByRef strIBTReg As String, _
                                      ByVal strResApp As String, ByVal strPurp As String)
        Try
            Dim i_rows As Integer
            Dim dblTxnAmt As Double
            Dim dsIBT As DataSet
            Dim drwIBT As DataRow
            dsIBT = New DataSet
            '16//02//2017'
            Call FnInitIBTReg(dsIBT)
            drwIBT = dsIBT.Tables(0).NewRow
            dsIBT.Tables(0).Rows.Add(drwIBT)
            With dsIBT.Tables(0).Rows(dsIBT.Tables(0).Rows.Count - 1)

                For i_rows = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTxnAmt = dblTxnAmt + CType(DsMnLgr.Tables("DetailLdgr").Rows(i_rows).Item("Amount"), Double)
                Next

                ' The IBT number logic matches FnFrameIBTRegister_INT: "RSAPP" keeps the current
                ' strIBTNo, and a new number is kept only when both objBnkSys calls return "-1".
                If strPurp <> "RSAPP" Then
                    '16/02/2017'
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                        If StrRet(0) = "-1" Then
                            strIBTNo = StrRet(1)
                        End If
                    End If
                End If
                .Item("IBTNo") = strIBTNo
                ' OprBrId here takes the TxnAcNo of detail row 1, not the header AcctID used by
                ' the other two functions.
                .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("TxnAcNo") '16/02/2017
                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("BrID")
                .Item("OrgTxnId") = intInsGrpID
                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("Ldgr")
                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("BrID")
                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("PrdID")
                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("AcctID")
                ' TxnAmt is detail row 1's own Amount, copied without rounding, rather than the
                ' summed dblTxnAmt.
                .Item("TxnAmt") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("Amount")
                .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("OprID")
                .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("BrID")
                .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("TxnPrdID")
                .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("TxnAcNo")
                .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("TxnBrID")
                .Item("OrgAppr") = "Y"
                .Item("ResAppr") = strResApp
                ' The business date comes from header row 1 instead of the shared strBusnDt,
                ' although the IBT number above was still requested with strBusnDt.
                .Item("BusnsDt") = DsMnLgr.Tables("HeaderLdgr").Rows(1).Item("BusnsDt")
                .Item("ResDt") = ""
                .Item("OrgMnuID") = strMnuId
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("LstModDt") = ""
                .Item("LstModBy") = ""
                .Item("ApprvdDt") = strLogDt
                .Item("ApprvdBy") = strUserID
                .Item("Approve") = "Y"
                .Item("SendToEdit") = "N"
                .Item("Reject") = "N"
                .Item("LstApprvdDt") = strLogDt
                .Item("LstApprvdBy") = strUserID
                .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(1).Item("TxnType")
            End With
            ' The output leaves only through strIBTReg, in the same format as the other two
            ' functions.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBT)

        Catch oExcp As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Identical in every step to FnFrameIBTRegister_INT: it reads row 0 of each ledger table, uses
    ''' the summed and rounded TxnAmt, and takes strBusnDt as the business date.
    ''' </summary>
    Public Function FnFrameIBTRegister_CSH(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, _
                                      ByRef strIBTXml As String, ByRef strIBTFAS As String, _
                                      ByRef strIBTReg As String, _
                                      ByVal strResApp As String, ByVal strPurp As String)
        Try
            Dim i_rows As Integer
            Dim dblTxnAmt As Double
            Dim dsIBT As DataSet
            Dim drwIBT As DataRow
            dsIBT = New DataSet
            '16//02//2017'
            Call FnInitIBTReg(dsIBT)
            drwIBT = dsIBT.Tables(0).NewRow
            dsIBT.Tables(0).Rows.Add(drwIBT)
            With dsIBT.Tables(0).Rows(dsIBT.Tables(0).Rows.Count - 1)

                For i_rows = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTxnAmt = dblTxnAmt + CType(DsMnLgr.Tables("DetailLdgr").Rows(i_rows).Item("Amount"), Double)
                Next

                If strPurp <> "RSAPP" Then
                    '16/02/2017'
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                        If StrRet(0) = "-1" Then
                            strIBTNo = StrRet(1)
                        End If
                    End If
                End If
                .Item("IBTNo") = strIBTNo
                .Item("OprBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("OrgTxnId") = intInsGrpID
                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                ' Math.Round with two digits uses round-half-to-even by default. For example, a
                ' total of 1500.757 is stored as 1500.76.
                .Item("TxnAmt") = System.Math.Round(dblTxnAmt, 2)
                .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")
                .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")
                .Item("OrgAppr") = "Y"
                .Item("ResAppr") = strResApp
                ' As in _INT, BusnsDt is the shared strBusnDt, matching the date used for the IBT
                ' number request.
                .Item("BusnsDt") = strBusnDt
                .Item("ResDt") = ""
                .Item("OrgMnuID") = strMnuId
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("LstModDt") = ""
                .Item("LstModBy") = ""
                .Item("ApprvdDt") = strLogDt
                .Item("ApprvdBy") = strUserID
                .Item("Approve") = "Y"
                .Item("SendToEdit") = "N"
                .Item("Reject") = "N"
                .Item("LstApprvdDt") = strLogDt
                .Item("LstApprvdBy") = strUserID
                .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")
            End With
            ' Serialises dsIBT into strIBTReg, which is the only place this function's result
            ' appears.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBT)

        Catch oExcp As Exception
            Throw
        End Try
    End Function
End Class
