' Decides how one ledger entry is approved and which ledger helper receives it.
' FnCallApprvLdgrDetl reads row 0 of the header and detail datasets at position Indx. It sets
' class-level posting flags, writes approval fields into the header, and sends both datasets as
' XML to one helper object. It then folds the helper's reply into a four-element result. FnGetLdgr
' maps a settlement code to a ledger index and can redirect it to index 5 (IDH). Both functions
' read and write shared class fields such as strTmpVch, IsExists and strLedgr, so values left by
' one call carry into the next.
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Math
Imports TTDataAccess.clsDataAccess
Imports TTDataAccess.clsDataTable
Imports TTDataAccess.clsTTDateTime
Partial Public Class clsInstLdgrPosting




    ''' <summary>
    ''' Returns four strings. Elements 0 to 2 come from the helper's reply, or are replaced when
    ''' unposting is not allowed. Element 2 is forced to "N" when balancing is off. Element 3 is
    ''' always the posting flag strPst.
    ''' </summary>
    Private Function FnCallApprvLdgrDetl(ByVal StrUnqID As String, ByVal DsHdr() As DataSet, ByVal DsDet() As DataSet, ByVal Indx As Integer, ByVal strLstApprvdBy As String, ByVal strLdgr As String, ByVal strMnuID As String, ByVal strLogDt As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim DsCg As New DataSet
            Dim dtpErr As New DataTable

            ' The declared size does not matter, because the array is replaced by whatever
            ' Fn_SAM_sSelEntryAllowed or a helper returns. Reading strRes(3) later needs the
            ' helper's array to hold at least four items.
            Dim strRes(2) As String
            Dim strResult(3) As String

            Dim strUnPst As String = "Y"
            Dim strPst As String = "Y"
            Dim strTag As String = "N", strInfFound As String = "N"
            Dim strMnInfFound As String = "N", strOppInfFound As String = "N"
            Dim strchklo As String = "N", stroverride As String = "N"
            Dim strRemrks As String, strPrdID As String
            Dim i As Integer

            ' These are class fields, so they are reset on every call; otherwise an "N" left by an
            ' earlier entry would carry over.
            strBaln = "Y"

            strMnFAS = "Y"
            strOppFAS = "Y"


            i = 0

            'By default the current logged branchid is OprBrID in all the detail tables.
            'If MnOrg Equals "Y" then OprBrID is taken from XML header table.
            If strOprBrID <> DsHdr(Indx).Tables(0).Rows(i)("BrID") And strMnOrg = "Y" Then
                ' The header row is changed in place, so the XML built from DsHdr further down
                ' carries the header branch as the operating branch.
                DsHdr(Indx).Tables(0).Rows(i)("OprBrID") = DsHdr(Indx).Tables(0).Rows(i)("BrID")
            End If


            ' Approval is granted when strResApp is "Y", when the logged branch matches the header
            ' branch, or always for the IDH ledger (index 5). Otherwise "N" is still passed to the
            ' helper as the approve flag.
            If strResApp = "Y" Or strOprBrID = DsHdr(Indx).Tables(0).Rows(i)("BrID") Or Indx = 5 Then
                strIsApprove = "Y"

            Else
                strIsApprove = "N"

            End If

            Dim strOprID As String, strDetSetlmntID As String, strAutoCr As String

            strOprID = DsHdr(Indx).Tables(0).Rows(i)("OprID")
            strDetSetlmntID = DsDet(Indx).Tables(0).Rows(i)("SetlmntID")
            IsExists = DsDet(Indx).Tables(0).Rows(i)("IsIDH")
            strAutoCr = DsDet(Indx).Tables(0).Rows(i)("AutoCr")

            ' IsEntryAllowd and IsChlnPrnt are only refreshed when the first returned element is
            ' "-1". In any other case they keep whatever value an earlier call left.
            strRes = Fn_SAM_sSelEntryAllowed(StrUnqID, strOprID, strMnuID, strDetSetlmntID)

            If strRes(0) = "-1" Then
                IsEntryAllowd = strRes(1)
                IsChlnPrnt = strRes(2)
            End If

            ' The first matching branch wins. For example, AutoCr "N", IsIDH "N" and IsChlnPrnt
            ' "N" reach the third branch, giving post Y, unpost Y and both FAS flags N. A
            ' challan-print entry with AutoCr "N" becomes a temporary voucher with balancing off,
            ' whatever IsIDH holds.
            If IsChlnPrnt = "Y" And strAutoCr = "N" Then

                strBaln = "N"
                strTmpVch = "Y"
                strPst = "N"
                strUnPst = "Y"
                strMnFAS = "N"
                strOppFAS = "N"

            ElseIf strAutoCr = "Y" And IsExists = "N" Then

                strPst = "Y"
                strUnPst = "Y"
                strMnFAS = "Y"
                strOppFAS = "Y"

            ElseIf strAutoCr = "N" And IsExists = "N" Then

                strPst = "Y"
                strUnPst = "Y"
                strMnFAS = "N"
                strOppFAS = "N"

            ElseIf IsExists = "Y" Then

                ' strTmpVch is not set earlier in this call on this path, so the value tested here
                ' is the one left in the class field by a previous call.
                If strTmpVch = "Y" Then

                    strPst = "Y"
                    strUnPst = "Y"
                    strMnFAS = "Y"
                    strOppFAS = "Y"

                ElseIf strAutoCr = "N" And strActMnLdgr = "CSH" And (strSetlmntID = "TTFR" Or strSetlmntID = "BTFR") Then

                    ' Uses the class field strSetlmntID, not the detail row's strDetSetlmntID. A
                    ' manual cash-ledger transfer (TTFR or BTFR) blocks posting but still allows
                    ' unposting.
                    strPst = "N"
                    strUnPst = "Y"
                    strMnFAS = "Y"
                    strOppFAS = "Y"


                Else

                    ' Setting unpost to "N" here later makes the result carry "-1" and an empty
                    ' message, unless the menu is HM4_ABB.
                    strPst = "Y"
                    strUnPst = "N"
                    strMnFAS = "Y"
                    strOppFAS = "Y"

                End If

            End If

            If strAutoCr = "N" Then

                Select Case Indx
                    Case 1
                        'cash
                        strTag = "Y"
                    Case 2, 3, 4, 6, 7, 8, 9, 10
                        strTag = "Y"
                    Case 5
                        strTag = "N"

                End Select
            End If

            If IsExists = "Y" Then

                If Indx = 5 Then
                    ' Only an existing IDH entry on index 5 sets the InstPost value written into
                    ' the detail row below.
                    strInfFound = "Y"
                End If

                Select Case Indx
                    Case 1
                        'Cash
                        strTag = "Y"
                    Case 2, 6
                        'BRS
                        strTag = "Y"
                    Case 5

                        strTag = "N"
                    Case 3, 4, 7, 8, 9, 10
                        'Dep,LON
                        strTag = "Y"
                End Select

            Else

                If IsEntryAllowd = "Y" Or strAutoCr = "Y" Then

                    Select Case Indx
                        Case 1
                            'Cash
                            strTag = "Y"
                        Case 2, 6
                            'BRS
                            strTag = "Y"
                        Case 5

                            strTag = "N"
                        Case 3, 4, 7, 8, 9, 10
                            'Dep,LON
                            strTag = "Y"
                    End Select

                End If

            End If
            i = 1

            If strIsApprove = "Y" Then

                If Indx = 1 Then
                    ' The cash ledger header keeps its approval flag in AcctApprvl, while every
                    ' other ledger uses Approve.
                    FnAssignToDS(DsHdr(Indx), "AcctApprvl", strIsApprove, i, "N")

                Else
                    FnAssignToDS(DsHdr(Indx), "Approve", strIsApprove, i, "N")
                End If

                FnAssignToDS(DsHdr(Indx), "LstApprvdBy", strLstApprvdBy, i, "N")
                FnAssignToDS(DsHdr(Indx), "LstApprvdDt", strLogDt, i, "N")
            End If


            ' The entry goes to the IDH helper when it is not the case that the old main ledger,
            ' the actual main ledger and a temporary voucher are all cash/"Y". In addition, either
            ' an existing IDH temporary voucher is involved, or both MnLdgr and ActMnLdgr are CSH.
            ' Example: MnLdgr CSH, ActMnLdgr CSH, strTmpVch "N" takes the IDH path. Old ledger
            ' CSH, actual CSH and strTmpVch "Y" falls through to the per-ledger Select.
            If Not (UCase(strOldMnLdgr) = "CSH" And DsHdr(Indx).Tables(0).Rows(0)("ActMnLdgr") = "CSH" And strTmpVch = "Y") _
            And ((IsExists = "Y" And strTmpVch = "Y") Or (DsHdr(Indx).Tables(0).Rows(0)("MnLdgr") = "CSH" And DsHdr(Indx).Tables(0).Rows(0)("ActMnLdgr") = "CSH")) Then

                ' The flags are written into row 0 before serialization, so the XML sent to the
                ' helper carries them.
                FnAssignToDS(DsDet(Indx), "InstPost", strInfFound, 0, "N")
                FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")

                ObjIDHilp.ScrXmlCaption = strSchemaCaptn

                strRes = ObjIDHilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)

                ' The fourth reply element is converted implicitly to an integer, so it must be
                ' numeric text.
                intIGrpSlNo = strRes(3)
            Else
                ' Only the DEP, LON, CUS and INT cases update intIGrpSlNo; the others leave the
                ' previous value. An Indx outside 1 to 10 matches no case, so strRes still holds
                ' the reply from Fn_SAM_sSelEntryAllowed.
                Select Case Indx
                    Case 1
                        'CASH

                        ObjCSHilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjCSHilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)


                    Case 2
                        'BRS

                        ObjBRSilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjBRSilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)

                    Case 3
                        'DEP


                        ObjDEPilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjDEPilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)

                        intIGrpSlNo = strRes(3)

                    Case 4
                        'LON


                        ObjLONilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjLONilp.FnApproveInstLdgrEntry(StrUnqID,
                                                                  FnXMLInAttrFrmt(DsHdr(Indx)),
                                                                  FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove,
                                                                  strAppXml,
                                                                  AllowOverride)
                        intIGrpSlNo = strRes(3)

                    Case 7
                        'FAM

                        ObjFAMilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjFAMilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)),
                            FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)

                    Case 8
                        'INS


                        ObjINSilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjINSilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)),
                                                                  FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)

                    Case 9
                        'CUS

                        ObjCUSilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjCUSilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)),
                                                                  FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)
                        intIGrpSlNo = strRes(3)

                    Case 10
                        'INT
                        ObjINTilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjINTilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)
                        intIGrpSlNo = strRes(3)

                    Case 5
                        'IDH
                        FnAssignToDS(DsDet(Indx), "InstPost", strInfFound, 0, "N")
                        FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                        FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                        FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")

                        ObjIDHilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjIDHilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)),
                                                                  FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)


                    Case 6
                        'IBT
                        ObjIBTilp.ScrXmlCaption = strSchemaCaptn

                        strRes = ObjIBTilp.FnApproveInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strIsApprove, strAppXml, AllowOverride)
                End Select

            End If

            ' When unposting is refused and the menu is not HM4_ABB, the helper's status and
            ' message are replaced by "-1" and an empty string. Its third element is still kept.
            If strUnPst = "Y" Or (strUnPst = "N" And strMnuID = "HM4_ABB") Then
                strResult(0) = strRes(0)
                strResult(1) = strRes(1)
                strResult(2) = strRes(2)
                strResult(3) = strPst
            Else

                strResult(0) = "-1"
                strResult(1) = ""
                strResult(2) = strRes(2)
                strResult(3) = strPst

            End If

            ' Balancing is only turned off on the challan-print branch, and that overrides the
            ' helper's third element with "N".
            If strBaln = "N" Then
                strResult(2) = strBaln
            End If
            Return strResult
        Catch
            ' Rethrows with the original stack trace; the Try block adds no handling of its own.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the ledger index to use and reports the underlying ledger through ActualLdgr. Cash
    ''' codes give 1, cheque or draft codes give 2, and IBT gives 6. Unknown codes give 0 and leave
    ''' strLedgr unchanged.
    ''' </summary>
    Private Function FnGetLdgr(ByRef ActualLdgr As Integer, ByVal strUnqID As String, ByVal SetlmntID As String,
                               ByVal PrdID As String, ByVal OprID As String, ByVal intMainLdgr As Integer, ByVal MainPrdID As String) As Integer
        Try
            Dim intLdgr As Integer
            Select Case SetlmntID

                Case "TCSH", "BCSH"
                    intLdgr = 1
                    strLedgr = "CSH"
                    If (intMainLdgr = intLdgr) Then
                        ' FnRtnIndxOnPrd is only called when the settlement ledger equals the main
                        ' ledger, and its return value is discarded.
                        FnRtnIndxOnPrd(intLdgr, strUnqID, PrdID)
                    End If
                    ActualLdgr = intLdgr
                Case "TCHK", "TDFT", "BCHK", "BDFT"

                    intLdgr = 2
                    strLedgr = "BRS"
                    If (intMainLdgr = intLdgr) Then
                        FnRtnIndxOnPrd(intLdgr, strUnqID, PrdID)
                    End If
                    ActualLdgr = intLdgr

                Case "TTFR", "BTFR"
                    ' intLdgr is still its default 0 when passed here, unless the call sets it by
                    ' reference. ActualLdgr and strLedgr are not touched in this case.
                    FnRtnIndxOnPrd(intLdgr, strUnqID, PrdID)
                ' IBT sets the index and name but does not set ActualLdgr.
                Case "IBT"
                    intLdgr = 6
                    strLedgr = "IBT"

            End Select
            ' OLedgr keeps the ledger name from before any IDH redirect below.
            OLedgr = strLedgr
            ' Uses the class fields strAutoCr and strSetlmntID, not the parameters. Example:
            ' AutoCr "N" with old main ledger BRS, and not an existing temporary voucher,
            ' redirects to IDH. Old ledger CSH with code TTFR does not redirect.
            If Not (strTmpVch = "Y" And IsExists = "Y") And strAutoCr = "N" _
            And (strOldMnLdgr = "CSH" And (strSetlmntID = "TCSH" Or strSetlmntID = "BCSH") Or (Not strOldMnLdgr = "CSH")) Then
                Dim strTableName As String
                strTableName = "IDH"
                strLedgr = "IDH"
                ' For a new IDH entry, ActualLdgr keeps the original index (for example 2 for
                ' TCHK) while 5 is returned. For an existing one, both become 5.
                If IsExists <> "Y" Then
                    ActualLdgr = intLdgr
                    intLdgr = 5
                Else
                    intLdgr = 5
                    ActualLdgr = intLdgr
                End If

            End If
            Return intLdgr
        Catch
            Throw
        End Try
    End Function
End Class
