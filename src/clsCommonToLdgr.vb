' Builds a one-row ledger posting table for a penalty collection and adjusts the matching
' appropriation rows by the penalty taken. FnBOforRDPenalty is the entry point. It parses the
' penalty and appropriation XML and resolves the ledger header table for the main ledger type. It
' then calls FnInitBODS to lay out the columns and FnFrameRDPenalBO to fill the row. FnInitBODS
' must run first because it reloads the shared DsOprDet field with the operation's GL heads, whose
' names become the columns FnFrameRDPenalBO fills. Stored procedure lookups go through the shared
' colParam and DSObj fields, which each call overwrites.
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTEncoderDecoder.Encoder_Decoder
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.BRValidation

Partial Public Class clsCommonToLdgr
    ''' <summary>
    ''' Converts between XML strings and DataSets in both directions for every method here.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Runs the stored procedures behind the lookup functions at the end of the class.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBRVld As New BRValidation.ClsBRValidation
    Dim objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO

    ''' <summary>
    ''' Parameter list reused by each stored procedure lookup; every lookup replaces it with a new
    ''' Collection before adding values.
    ''' </summary>
    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' Holds the result of the last SAM_sGetXsIntRev call and is overwritten on each call.
    ''' </summary>
    Dim DSObj As New DataSet
    ''' <summary>
    ''' GL heads of the current operation, one row per head; FnInitBODS reloads it and
    ''' FnBOforRDPenalty passes it on to FnFrameRDPenalBO.
    ''' </summary>
    Dim DsOprDet As New DataSet
    ''' <summary>
    ''' Ledger header table name set by FnBOforRDPenalty; the DsOM lookups read this table's first
    ''' row.
    ''' </summary>
    Dim strTblName As String
    ''' <summary>
    ''' Replaces the caller's DataSet with a fresh one holding an empty ITEMDET table of seven
    ''' string columns; the caller reads the result through the ByRef argument.
    ''' </summary>
    Public Function FnInitDmdChrgXML(ByRef DsChrgXMlDS As DataSet)
        Try
            DsChrgXMlDS = New DataSet
            DsChrgXMlDS.Tables.Add("ITEMDET")
            With DsChrgXMlDS.Tables(0).Columns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                .Add("PrdChrgID", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace intact.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the posting row as attribute-format XML, or "" when no row was built. As a side
    ''' effect it rewrites AppropXml with the adjusted appropriation amounts, but only when a row
    ''' was produced.
    ''' </summary>
    Public Function FnBOforRDPenalty(ByVal strUnqID As String, ByVal DsOM As DataSet, ByVal strPnlAmtXml As String, ByRef AppropXml As String, ByVal strMnLdgr As String, ByVal strMnuID As String, ByVal IntHdrCnt As Integer) As String
        Try
            Dim DsLDMly As New DataSet
            Dim dsCharge As New DataSet
            Dim dsAppXML As New DataSet
            Dim strBOXml As String = ""

            DsLDMly = objTdll.FnXMLToDS(strPnlAmtXml, "")
            dsAppXML = objTdll.FnXMLToDS(AppropXml, "")
            ' For purpose "L", a main ledger of "DEP" resolves to "DEP_tInstLdgrHdr", and DsOM
            ' must hold a table of that name.
            strTblName = FnGetTblName(strMnLdgr, "L")

            ' Both the penalty XML and the appropriation XML must carry data. If either is empty,
            ' dsCharge keeps no tables and the method returns "".
            If DsLDMly.Tables.Count <> 0 And AppropXml <> "" Then
                If DsLDMly.Tables(0).Rows.Count <> 0 Then
                    ' Only the first row of the ledger header table is used, here and throughout
                    ' the framing.
                    FnInitBODS(strUnqID, dsCharge, DsOM.Tables(strTblName).Rows(0)("OprID"))
                    FnFrameRDPenalBO(strUnqID, dsCharge, DsOM, DsLDMly, dsAppXML, DsOprDet, strMnuID, IntHdrCnt, strTblName)
                End If
            End If
            ' Checking Tables.Count first avoids indexing Tables(0) on the empty DataSet created
            ' at the top when no row was framed.
            If dsCharge.Tables.Count <> 0 Then
                If dsCharge.Tables(0).Rows.Count <> 0 Then
                    strBOXml = objTdll.FnXMLInAttrFrmt(dsCharge)
                    AppropXml = objTdll.FnXMLInAttrFrmt(dsAppXML)
                End If
            End If
            Return strBOXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Recreates dsCharge and DsOprDet, so any earlier contents of either are discarded.
    ''' </summary>
    Private Function FnInitBODS(ByVal StrUnqID As String, ByRef dsCharge As DataSet, ByVal stroprID As String)
        Try
            Dim intCnt As Integer
            Dim arrOprDet(2) As String
            DsOprDet = New DataSet
            dsCharge = New DataSet
            dsCharge.Tables.Add("ITEMDET")
            With dsCharge.Tables(0).Columns
                ' Loads the operation's GL heads before the columns are laid out, because each
                ' head name becomes a column of its own.
                arrOprDet = Func_SAM_sSelOprsOptions(StrUnqID, stroprID)
                DsOprDet = objTdll.FnXMLToDS(arrOprDet(1), "")
                .Add("HeadName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                ' The GL head columns sit between AcctID and TxnAmount. A head name that repeats,
                ' or that matches one of the fixed column names, makes Columns.Add throw a
                ' DuplicateNameException.
                For intCnt = 0 To DsOprDet.Tables(0).Rows.Count - 1
                    .Add(DsOprDet.Tables(0).Rows(intCnt)("GLHeadName"), Type.GetType("System.String"))
                Next
                .Add("TxnAmount", Type.GetType("System.String"))
                .Add("AOprtnID", Type.GetType("System.String"))
                .Add("TxnBranch", Type.GetType("System.String"))
                .Add("TxnProduct", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))

                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavour", Type.GetType("System.String"))
                .Add("GLType", Type.GetType("System.String"))
                .Add("GLHead", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Option", Type.GetType("System.String"))

                .Add("PKID", Type.GetType("System.String"))
                .Add("IDHID", Type.GetType("System.String"))
                .Add("AutoCr", Type.GetType("System.String"))
                .Add("GLHeadGrp", Type.GetType("System.String"))
                .Add("VchType", Type.GetType("System.String"))

                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.String"))
                .Add("IsIDH", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' TokenNo is the only non-string column and is set to the integer 0 when the row
                ' is framed.
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("TmpVch", Type.GetType("System.String"))
                .Add("Purpose", Type.GetType("System.String"))
                .Add("ChargeID", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("BRSID", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("DTXTAOprtnID", Type.GetType("System.String"))
                .Add("DLTXTTrnProduct", Type.GetType("System.String"))
                .Add("DLTXTTrnACNo", Type.GetType("System.String"))
                .Add("DLTXTTrnBranchName", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    Private Function FnFrameRDPenalBO(ByVal StrUnqID As String, ByRef DsPenal As DataSet, ByVal DsOM As DataSet, ByVal DsPnlAmt As DataSet, ByRef DsApp As DataSet _
                                         , ByVal DsOprDet As DataSet, ByVal StrMnuID As String, ByVal IntHdrCnt As Integer, ByVal strTblName As String)
        Try
            Dim dr As DataRow
            Dim DsAOprtn As DataSet
            Dim intCnt As Integer
            Dim intCnt1 As Integer
            Dim intCnt2 As Integer
            Dim intSetPrd As Integer = 0
            Dim intTermPrd As Integer
            Dim strPrincAmt As String
            Dim strIntAmt As String
            Dim strAmount As String
            Dim strOptJavaSP As String
            Dim dblTotalDMDPnlAmnt As Double
            Dim dblPnlAmtDue As Double = 0

            Dim arrGetTAOprtn(2) As String
            Dim strAOprtnXML As String
            Dim strTxnProduct As String
            Dim strTxnAccount As String
            Dim objoutParam As Object
            Dim arrOprDet() As String
            DsAOprtn = New DataSet


            ' The row is added first and then edited through the last-row index. Because
            ' FnInitBODS has just created the table, this is its only row.
            dr = DsPenal.Tables(0).NewRow
            DsPenal.Tables(0).Rows.Add(dr)
            With DsPenal.Tables(0).Rows(DsPenal.Tables(0).Rows.Count - 1)
                ' Every GL head column starts at 0.0; only heads of option type "2" get the
                ' penalty amount further on.
                For intCnt1 = 0 To DsOprDet.Tables(0).Rows.Count - 1
                    .Item(DsOprDet.Tables(0).Rows(intCnt1)("GLHeadName")) = 0.0
                Next
                .Item("BrID") = DsOM.Tables(strTblName).Rows(0)("BrID")
                .Item("PrdID") = DsOM.Tables(strTblName).Rows(0)("PrdID")
                .Item("AcctID") = DsOM.Tables(strTblName).Rows(0)("AcctID")
                ' TxnBranch comes from the control table's operating branch, while BrID comes from
                ' the account's ledger header.
                .Item("TxnBranch") = DsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                ' Looks up which operation takes up the penalty for this product, using the option
                ' type of the first penalty row and the purpose "Penalty_Colln".
                arrGetTAOprtn = Fn_SAM_sGetXsIntRev(StrUnqID, StrMnuID, DsOM.Tables(strTblName).Rows(0)("OprID"), DsPnlAmt.Tables(0).Rows(0)("OptnTypeID"), DsOM.Tables(strTblName).Rows(0)("PrdID"), "Penalty_Colln")
                ' "-1" means a taking operation was found. Otherwise the row stays in the table
                ' with only the GL heads, BrID, PrdID, AcctID and TxnBranch set.
                If arrGetTAOprtn(0) = "-1" Then
                    DsAOprtn = objTdll.FnXMLToDS(arrGetTAOprtn(1), "")
                    .Item("AOprtnID") = DsAOprtn.Tables(0).Rows(0)("AOprtnID")
                    .Item("TxnProduct") = DsAOprtn.Tables(0).Rows(0)("TxnProduct")
                    .Item("TxnACNo") = DsAOprtn.Tables(0).Rows(0)("TxnACNo")
                    .Item("Option") = DsAOprtn.Tables(0).Rows(0)("SetlmntID")
                    .Item("HeadName") = DsAOprtn.Tables(0).Rows(0)("HeadName")
                    .Item("GLHeadGrp") = DsAOprtn.Tables(0).Rows(0)("GLHeadGrp")
                    .Item("VchType") = DsAOprtn.Tables(0).Rows(0)("VchType")
                    .Item("GLType") = DsAOprtn.Tables(0).Rows(0)("GLType")
                    .Item("GLHead") = DsAOprtn.Tables(0).Rows(0)("GLHead")
                    .Item("AutoCr") = DsAOprtn.Tables(0).Rows(0)("AutoCr")
                    .Item("IDHID") = DsAOprtn.Tables(0).Rows(0)("IDHID")
                    .Item("OprID") = DsOM.Tables(strTblName).Rows(0)("OprID")
                    .Item("DTXTAOprtnID") = DsAOprtn.Tables(0).Rows(0)("OprtnName")
                    .Item("DLTXTTrnProduct") = ""
                    .Item("DLTXTTrnACNo") = ""
                    .Item("DLTXTTrnBranchName") = ""

                    'adjust the customer's appropriation amounts by the penalty collected
                    For intCnt = 0 To DsApp.Tables(0).Rows.Count - 1
                        ' Only appropriation rows of option type "2" for this same branch, product
                        ' and account are adjusted. If none match, dblPnlAmtDue stays 0 and the
                        ' posting carries zero amounts.
                        If DsApp.Tables(0).Rows(intCnt)("OptnTypeID") = "2" And _
                            DsApp.Tables(0).Rows(intCnt)("BrID") = DsOM.Tables(strTblName).Rows(0)("BrID") And _
                            DsApp.Tables(0).Rows(intCnt)("PrdID") = DsOM.Tables(strTblName).Rows(0)("PrdID") And _
                            DsApp.Tables(0).Rows(intCnt)("AcctID") = DsOM.Tables(strTblName).Rows(0)("AcctID") Then

                            ' The penalty taken is the smaller of AmtDueFrm and OverDueAmt. For
                            ' example, 150 due against 100 overdue gives 100. When several rows
                            ' match, the last one sets the posted amount.
                            If CDbl(DsPnlAmt.Tables(0).Rows(0)("AmtDueFrm")) > DsApp.Tables(0).Rows(intCnt)("OverDueAmt") Then _
                              dblPnlAmtDue = DsApp.Tables(0).Rows(intCnt)("OverDueAmt") Else _
                              dblPnlAmtDue = DsPnlAmt.Tables(0).Rows(0)("AmtDueFrm")

                            ' The option amount grows by the penalty, and the pending amount
                            ' shrinks by it. For example, OptnAmt 20 becomes 120 and PendAmt 300
                            ' becomes 200 for a penalty of 100.
                            DsApp.Tables(0).Rows(intCnt)("OptnAmt") = Math.Round(CDbl(DsApp.Tables(0).Rows(intCnt)("OptnAmt")) + dblPnlAmtDue, 2)
                            DsApp.Tables(0).Rows(intCnt)("PendAmt") = Math.Round(CDbl(DsApp.Tables(0).Rows(intCnt)("PendAmt")) - dblPnlAmtDue, 2)
                            ' Previous pending absorbs the penalty first, and only the rest comes
                            ' off current. With Prev 60, Curr 240 and a penalty of 100, Curr
                            ' becomes 240 - (100 - 60) = 200.
                            If CDbl(DsApp.Tables(0).Rows(intCnt)("CurrPendingAmt")) > dblPnlAmtDue Then
                                DsApp.Tables(0).Rows(intCnt)("CurrPendingAmt") = Math.Round(CDbl(DsApp.Tables(0).Rows(intCnt)("CurrPendingAmt")) - Math.Max(0, CDbl(dblPnlAmtDue) - CDbl(DsApp.Tables(0).Rows(intCnt)("PrevPendingAmt"))), 2)
                            Else
                                DsApp.Tables(0).Rows(intCnt)("CurrPendingAmt") = 0
                            End If
                            ' Continuing the example, Prev 60 is not above 100, so it drops to 0.
                            ' Prev plus Curr then goes from 300 to 200, matching PendAmt.
                            If CDbl(DsApp.Tables(0).Rows(intCnt)("PrevPendingAmt")) > dblPnlAmtDue Then
                                DsApp.Tables(0).Rows(intCnt)("PrevPendingAmt") = Math.Round(CDbl(DsApp.Tables(0).Rows(intCnt)("PrevPendingAmt")) - dblPnlAmtDue, 2)
                            Else
                                DsApp.Tables(0).Rows(intCnt)("PrevPendingAmt") = 0
                            End If
                        End If
                    Next
                    ' The penalty amount goes into each GL head column whose option type is "2".
                    For intCnt2 = 0 To DsOprDet.Tables(0).Rows.Count - 1
                        If DsOprDet.Tables(0).Rows(intCnt2)("OptnTypeID") = "2" Then
                            .Item(DsOprDet.Tables(0).Rows(intCnt2)("GLHeadName")) = Math.Round(dblPnlAmtDue, 2)
                        End If
                    Next
                    .Item("TxnAmount") = Math.Round(CDbl(dblPnlAmtDue), 2)

                    .Item("CyID") = DsOM.Tables(strTblName).Rows(0)("CyID")
                    ' The cheque, drawee, PKID and TmpVch fields get a single space, while TxnJVNo
                    ' and ChargeID get an empty string.
                    .Item("TxnChqNo") = " "
                    .Item("TxnChqDt") = " "
                    .Item("TxnDraweeBnk") = " "
                    .Item("TxnDraweeBrn") = " "
                    .Item("TxnInFavour") = " "
                    .Item("PKID") = " "
                    .Item("IsIDH") = DsOM.Tables("TBLCONTROL").Rows(0)("CHKForIDH")
                    .Item("GrdRecStatus") = "NI"
                    .Item("TokenNo") = 0
                    .Item("TmpVch") = " "
                    .Item("TxnJVNo") = ""
                    .Item("ValueDt") = DsOM.Tables(strTblName).Rows(0)("BusnDt")
                    .Item("AvailDt") = DsOM.Tables(strTblName).Rows(0)("BusnDt")
                    .Item("Purpose") = "Auto"
                    .Item("ChargeID") = ""

                    ' With OprID "12" the narration reads "Oprtn. ID 12 " and keeps its trailing
                    ' space.
                    .Item("Narration") = "Oprtn. ID " + DsOM.Tables(strTblName).Rows(0)("OprID") + " "
                    .Item("HdrUnqID") = IntHdrCnt
                    ' Places this row after the rows already on the grid: a count of 3 gives
                    ' InsGrpSlNo 4.
                    .Item("InsGrpSlNo") = DsOM.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") + 1
                End If
            End With

        Catch
            Throw
        End Try
    End Function

#Region "Get the TablePrefix"
    ''' <summary>
    ''' Maps a product type to its ledger header table for purpose "L". "INT", "SUN" and "BRS" share
    ''' INT_tInstLdgrHdr, "CSH" and "VAULT" share CSH_tInstLdgrHdr, and "CUS" maps to a share ledger
    ''' header. Any other type or purpose reaches End Function and yields Nothing.
    ''' </summary>
    Private Function FnGetTblName(ByVal PrdType As String,
                                  ByVal Purpose As String) As String
        Try
            Select Case PrdType
                Case "CSH", "VAULT"
                    If Purpose = "L" Then
                        Return "CSH_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "DEP"
                    If Purpose = "L" Then
                        Return "DEP_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "LON"
                    If Purpose = "L" Then
                        Return "LON_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "IDH"
                    If Purpose = "L" Then
                        Return "IDH_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "FAM"
                    If Purpose = "L" Then
                        Return "FAM_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "INS"
                    If Purpose = "L" Then
                        Return "INS_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "CUS"
                    If Purpose = "L" Then
                        Return "CUS_tShrInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
                Case "INT", "SUN", "BRS"
                    If Purpose = "L" Then
                        Return "INT_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then

                    End If
            End Select
        Catch
            Throw
        End Try
    End Function


#End Region

    ''' <summary>
    ''' The menu whose charges a transfer of an operation to its contra operation and option
    ''' takes (SAM_sGetTfrMnuID); "" when the transfer takes none.
    ''' </summary>
    Public Function Fn_SAM_sGetTfrMnuID(ByVal StrUnqID As String, ByVal strOprID As String, ByVal strContraOprtnID As String, ByVal strSetlmntID As String) As String
        Return FnRtnValue(StrUnqID, "SAM_sGetTfrMnuID", strOprID, strContraOprtnID, strSetlmntID)
    End Function

    ''' <summary>
    ''' The operation that takes up an amount of an option type of a product for a purpose, such
    ''' as "Penalty_Colln" (SAM_sGetXsIntRev): "-1" and the XML of its row (AOprtnID, OprtnName,
    ''' TxnProduct, TxnACNo, SetlmntID, HeadName, GLHeadGrp, VchType, GLType, GLHead, AutoCr,
    ''' IDHID), or "0" when there is none.
    ''' </summary>
    Private Function Fn_SAM_sGetXsIntRev(ByVal StrUnqID As String, ByVal StrMnuID As String, ByVal strOprID As String, ByVal strOptnTypeID As String, ByVal strPrdID As String, ByVal strPurpose As String) As String()
        ' Values are added in this order and passed to SAM_sGetXsIntRev as a single collection.
        colParam = New Collection
        colParam.Add(StrMnuID)
        colParam.Add(strOprID)
        colParam.Add(strOptnTypeID)
        colParam.Add(strPrdID)
        colParam.Add(strPurpose)
        DSObj = objTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetXsIntRev", colParam)
        ' Reads Tables(0) without checking Tables.Count, so the procedure is expected to return at
        ' least one result table.
        If DSObj.Tables(0).Rows.Count = 0 Then Return New String() {"0", ""}
        Return New String() {"-1", DSObj.GetXml()}
    End Function

    ''' <summary>
    ''' The general-ledger heads of an operation for all its options (SAM_sSelOprsOptions): "-1"
    ''' and the XML of their rows.
    ''' </summary>
    Private Function Func_SAM_sSelOprsOptions(ByVal StrUnqID As String, ByVal stroprID As String) As String()
        ' The operation ID goes in with an empty string as the second value. The result always
        ' starts with "-1", even when no rows come back.
        colParam = New Collection
        colParam.Add(stroprID)
        colParam.Add("")
        Return New String() {"-1", objTxn.FuncSPRtnDS(StrUnqID, "SAM_sSelOprsOptions", colParam).GetXml()}
    End Function
End Class
