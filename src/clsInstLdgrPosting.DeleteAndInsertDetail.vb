Option Strict Off
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.HttpContext
Imports WELNONO.clsGLOrgLogic
Imports WELNONOFRW.clsBSFrameWork
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Deletes an entry by delegating to FnSAM_sInstLdgr_DEL. That call takes the group ID before
    ''' the business date, so its argument order differs from this method's own parameters; keep
    ''' both in step when editing either one.
    ''' </summary>
    Public Function FnDeleteInstLdgrEntry(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal strBusnDt As String, ByVal intInsGrpID As Integer, ByVal strMnLdgr As String, Optional ByVal strUnAuth As String = "Y") As String()
        Try
            Return FnSAM_sInstLdgr_DEL(strUnqID, strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, strUnAuth)
        Catch
            ' Throw without an argument rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Posts one entry, choosing the ledger handler from the Ldgr column of the first header row.
    ''' Each handler gets the schema caption first and then the header and detail sets as XML. A
    ''' Ldgr value that matches no case calls no handler, and the first three result slots are then
    ''' Nothing.
    ''' </summary>
    Private Function FnCallInsLdgrDetl(ByVal StrUnqID As String, ByVal DsHdr As DataSet, ByVal DsDet As DataSet, ByVal strMnuID As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strRtData(2) As String
            Dim strReturnValue(3) As String
            ' These are class fields, not locals, so the values set here stay in place for any
            ' later call on the same instance that reads them.
            strAppTag = "Y"
            strInstPost = "N"
            strShwToHO = "N"
            strShwToResBr = "N"
            strResEntry = "N"
            strOrgEntry = "N"
            strBaln = "Y"
            Select Case DsHdr.Tables(0).Rows(0).Item("Ldgr")
                ' VAULT entries go through the same cash handler as CSH.
                Case Is = "CSH", "VAULT"
                    'Call the DB Library
                    ObjCSHilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjCSHilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "BRS"
                    'Call the DB Library
                    ObjBRSilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjBRSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "DEP"
                    'Call the DB Library
                    ObjDEPilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjDEPilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "LON"
                    'Call the DB Library
                    ObjLONilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjLONilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                ' FAM posts through ObjFAMilp, which is declared with the deposit handler's type.
                ' INS, the next case, uses an object of the loan handler's type.
                Case Is = "FAM"
                    'Call the DB Library
                    ObjFAMilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjFAMilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "INS"
                    'Call the DB Library
                    ObjINSilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjINSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "CUS"
                    'Call the DB Library
                    ObjCUSilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjCUSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                ' SUN entries go through the interest handler too.
                Case Is = "INT", "SUN"
                    'Call the DB Library
                    ObjINTilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjINTilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
                Case Is = "IDH"
                    ' IDH entries are stamped before they are turned into XML: no instrument post
                    ' on the detail, and balance Y, no temporary voucher and IsExists N on the
                    ' header. These values must be in the sets before FnXMLInAttrFrmt runs, or the
                    ' handler will not see them.
                    Call FnAssignToDS(DsDet, "InstPost", strInstPost, 0, "N")
                    Call FnAssignToDS(DsHdr, "Baln", strBaln, 0, "N")
                    Call FnAssignToDS(DsHdr, "TmpVch", "N", 0, "N")
                    Call FnAssignToDS(DsHdr, "IsExists", "N", 0, "N")
                    'Call the DB Library
                    ObjIDHilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjIDHilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)

                Case Is = "IBT"
                    ' IBT headers are sent with all four routing flags set to N, and the detail
                    ' with InstPost N.
                    Call FnAssignToDS(DsHdr, "ShowToHO", strShwToHO, 0, "N")
                    Call FnAssignToDS(DsHdr, "ShowToResBr", strShwToResBr, 0, "N")
                    Call FnAssignToDS(DsHdr, "ResEntry", strResEntry, 0, "N")
                    Call FnAssignToDS(DsHdr, "OrgEntry", strOrgEntry, 0, "N")
                    Call FnAssignToDS(DsDet, "InstPost", strInstPost, 0, "N")
                    'Call the DB Library
                    ObjIBTilp.ScrXmlCaption = strSchemaCaptn
                    strRtData = ObjIBTilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr), FnXMLInAttrFrmt(DsDet), strAppTag, strAppXml, AllowOverride)
            End Select

            ' Copies the handler's first three results. Slot 3 carries strBaln, which this
            ' overload always leaves at Y.
            strReturnValue(0) = strRtData(0)
            strReturnValue(1) = strRtData(1)
            strReturnValue(2) = strRtData(2)
            strReturnValue(3) = strBaln

            Return strReturnValue
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Posts the entry at position Indx of the header and detail arrays. Indx picks the ledger: 1
    ''' CSH, 2 BRS, 3 DEP, 4 LON, 5 IDH, 6 sundry within IBT, 7 FAM, 8 INS, 9 CUS, 10 INT. The
    ''' strAppTag parameter hides the class field of the same name, and N means an approval
    ''' transaction is running.
    ''' </summary>
    Private Function FnCallInsLdgrDetl(ByVal StrUnqID As String, ByVal DsHdr() As DataSet, ByVal DsDet() As DataSet, _
                                       ByVal Indx As Integer, ByVal strAppTag As String, ByVal strMnuID As String, _
                                       ByVal strLogDt As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strRtData(2) As String
            Dim strReturnValue(3) As String
            Dim strShwToHO As String
            Dim strShwToResBr As String
            Dim strResEntry As String
            Dim strOrgEntry As String
            Dim strAutoCr As String
            Dim strOprID As String
            Dim strEntSetlmntID As String
            Dim strAppTg As String
            Dim strInstPost As String
            Dim strDetInstPost As String
            Dim strApprove As String
            Dim Indx1 As Integer
            strAppTg = "Y"
            strInstPost = "Y"
            strApprove = "N"
            strIsApprove = "N"
            strDetInstPost = "N"
            strShwToHO = "N"
            strShwToResBr = "N"
            strResEntry = "N"
            strOrgEntry = "N"
            strBaln = "Y"
            strMnFAS = "Y"
            strOppFAS = "Y"
            ' Indx1 stays 0, so every lookup below reads or changes the first row only.
            Indx1 = 0

            'checking operator's branch and the transacting branch of entries added by him. 
            If strOprBrID <> DsHdr(Indx).Tables(0).Rows(Indx1).Item("BrID") And strMnOrg = "Y" Then
                'FOR ANY ORG/INSTALLATION ALTERING A POSTING DULY POSTED BY ANOTHER BRANCH WE NEED TO CHECK THE OPERATOR'S BRANCH AND CHECK IF ORIGINAL ENTRY IS PERMITTED
                DsHdr(Indx).Tables(0).Rows(Indx1)("OprBrID") = DsHdr(Indx).Tables(0).Rows(Indx1).Item("BrID")
            End If
            ' IsExists, strTmpVch and strBaln are class fields and are overwritten on every call.
            strOprID = DsHdr(Indx).Tables(0).Rows(Indx1).Item("OprID")
            strEntSetlmntID = DsDet(Indx).Tables(0).Rows(Indx1).Item("SetlmntID")
            IsExists = DsDet(Indx).Tables(0).Rows(Indx1).Item("IsIDH")
            strAutoCr = DsDet(Indx).Tables(0).Rows(Indx1).Item("AutoCr")
            strTmpVch = DsDet(Indx).Tables(0).Rows(Indx1).Item("TmpVch")
            strRtData = Fn_SAM_sSelEntryAllowed(StrUnqID, strOprID, strMnuID, strEntSetlmntID)  'CHECKING WHETHER THE OPERATOR IS PERMITTED ENTRY BASED ON AUTHORIZATION MENU

            ' Only a "-1" status refreshes the permission and challan flags. Any other status
            ' leaves whatever an earlier call on this instance set.
            If strRtData(0) = "-1" Then
                IsEntryAllowd = strRtData(1)
                IsChlnPrnt = strRtData(2)
            End If
            ' The branches are tried in order, so challan printing without auto-credit wins even
            ' when the entry already exists. The entry then becomes a temporary voucher with no
            ' balance update, no instrument post and no FAS on either side. If AutoCr and IsIDH
            ' are neither Y nor N, no branch runs and the defaults above stand.
            If IsChlnPrnt = "Y" And strAutoCr = "N" Then
                strBaln = "N"
                strTmpVch = "Y"
                strInstPost = "N"
                strAppTg = "Y"
                strMnFAS = "N"
                strOppFAS = "N"
            ElseIf strAutoCr = "Y" And IsExists = "N" Then
                strInstPost = "Y"
                strAppTg = "Y"
                strMnFAS = "Y"
                strOppFAS = "Y"
            ElseIf strAutoCr = "N" And IsExists = "N" Then
                strInstPost = "Y"
                strAppTg = "Y"
                strMnFAS = "N"
                strOppFAS = "N"
            ElseIf IsExists = "Y" Then
                ' An existing entry that is a temporary voucher is posted with FAS on both sides.
                If strTmpVch = "Y" Then
                    strInstPost = "Y"
                    strAppTg = "Y"
                    strMnFAS = "Y"
                    strOppFAS = "Y"
                Else
                    If strAutoCr = "N" And strActMnLdgr = "CSH" And (strSetlmntID = "TTFR" Or strSetlmntID = "BTFR") Then
                        strInstPost = "N" 'THIS IS TO HANDLE ONLY TTFR AND BTFR IN CSH LDGR FOR IDH... NO FAS SHOULD HAPPEN
                        strAppTg = "Y"
                        strMnFAS = "Y"
                        strOppFAS = "Y"
                    Else
                        ' Setting strAppTg to N here makes the method report success, "-1" with an
                        ' empty message, whatever the handler returned in its first two slots.
                        strInstPost = "Y"
                        strAppTg = "N"
                        strMnFAS = "Y"
                        strOppFAS = "Y"
                    End If
                End If
            End If
            If strAutoCr = "N" Then
                If strAppTag = "N" Then	 'this means selapptxn is in progress...
                    Select Case Indx
                        Case Is = 1 'CSH LDGR INST. FAS
                            strApprove = "Y" 'CSH will be an auto credit when response is CSH
                        Case Is = 2, 3, 4, 6, 7, 8, 9, 10 'others instl. FAS
                            strApprove = "Y" 'others will be an auto credit unless response is IDH
                        Case Is = 5 'CSH LDGR ENTRY
                            strApprove = "N" 'CSH will be at first mode of fas unless response is IDH
                    End Select
                End If
            End If
            If IsExists = "Y" Then
                If Indx = 5 Then
                    strDetInstPost = "Y"
                End If
                If strAppTag = "N" Then	'this means selapptxn is in progress...
                    Select Case Indx
                        Case Is = 1 'CSH LDGR INST. FAS
                            strApprove = "Y" 'CSH will be an auto credit when response is CSH
                        Case Is = 2, 6 'others instl. FAS
                            strApprove = "Y" 'others will be an auto credit unless response is IDH
                        Case Is = 5 'CSH LDGR ENTRY
                            strApprove = "N" 'CSH will be at first mode of fas unless response is IDH
                        Case Is = 3, 4, 7, 8, 9, 10 'others instl. FAS
                            strApprove = "Y"
                    End Select
                End If
            Else
                If IsEntryAllowd = "Y" Or strAutoCr = "Y" Then	 'checking whether the entry is allowed or not based on Posting Authority Matrix. If not allowed it will still create
                    If strAppTag = "N" Then	 'this means selapptxn is in progress...
                        Select Case Indx
                            Case Is = 1 'CSH LDGR INST. FAS
                                strApprove = "Y" 'CSH will be an auto credit when response is CSH
                            Case Is = 2, 6 'others instl. FAS
                                strApprove = "Y" 'others will be an auto credit unless response is IDH
                            Case Is = 5 'CSH LDGR ENTRY
                                strApprove = "N" 'CSH will be at first mode of fas unless response is IDH
                            Case Is = 3, 4, 7, 8, 9, 10 'others instl. FAS
                                strApprove = "Y"
                        End Select
                    End If
                End If
            End If

            ' The cash ledger keeps its approval flag in AcctApprvl, and every other ledger uses
            ' Approve. Both columns receive strApprove.
            If Indx = 1 Then
                Call FnAssignToDS(DsHdr(Indx), "AcctApprvl", strApprove, 1, "N")
            Else
                Call FnAssignToDS(DsHdr(Indx), "Approve", strApprove, 1, "N")
            End If
            ' Outside an approval transaction the entry is marked as approved by Auto and dated
            ' with strLogDt.
            If strAppTag = "Y" Then
                Call FnAssignToDS(DsHdr(Indx), "LstApprvdBy", "Auto", 1, "N")
                Call FnAssignToDS(DsHdr(Indx), "LstApprvdDt", strLogDt, 1, "N")
            End If


            ' The IDH handler takes the entry when it is an existing temporary voucher, or when
            ' both MnLdgr and ActMnLdgr are CSH. The exception is a temporary voucher whose old
            ' and actual main ledger are both CSH; it goes to the Indx case below even if it
            ' already exists.
            If Not (UCase(strOldMnLdgr) = "CSH" And DsHdr(Indx).Tables(0).Rows(0).Item("ActMnLdgr") = "CSH" And strTmpVch = "Y") And ((IsExists = "Y" And strTmpVch = "Y") Or (DsHdr(Indx).Tables(0).Rows(0).Item("MnLdgr") = "CSH" And DsHdr(Indx).Tables(0).Rows(0).Item("ActMnLdgr") = "CSH")) Then
                Call FnAssignToDS(DsDet(Indx), "InstPost", strDetInstPost, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")
                'Call the DB Library
                ObjIDHilp.ScrXmlCaption = strSchemaCaptn
                strRtData = ObjIDHilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                If strAppTag = "Y" Then
                    ' The group serial number comes back in slot 3, so the handler must return at
                    ' least four values. With Option Strict Off the string is converted to
                    ' Integer, and a non-numeric value throws.
                    intIGrpSlNo = strRtData(3)
                End If
            Else
                ' Indx values outside 1 to 10 match no case, so no handler runs and the first
                ' three result slots are Nothing.
                Select Case Indx
                    Case Is = 1
                        'Call the DB Library
                        ObjCSHilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjCSHilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case Is = 2
                        'Call the DB Library
                        ObjBRSilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjBRSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case Is = 3
                        'Call the DB Library
                        ObjDEPilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjDEPilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                        ' Only DEP, LON, CUS, INT and the IDH path record the group serial number.
                        ' The others leave intIGrpSlNo as it was.
                        If strAppTag = "Y" Then
                            intIGrpSlNo = strRtData(3)
                        End If

                    Case Is = 4
                        'Call the DB Library
                        ObjLONilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjLONilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                        If strAppTag = "Y" Then
                            intIGrpSlNo = strRtData(3)
                        End If

                    Case Is = 7
                        'Call the DB Library
                        ObjFAMilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjFAMilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case Is = 8
                        'Call the DB Library
                        ObjINSilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjINSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case Is = 9
                        'Call the DB Library
                        ObjCUSilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjCUSilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                        If strAppTag = "Y" Then
                            intIGrpSlNo = strRtData(3)
                        End If
                    Case Is = 10
                        'Call the DB Library
                        ObjINTilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjINTilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                        If strAppTag = "Y" Then
                            intIGrpSlNo = strRtData(3)
                        End If
                    ' Stamps the same four flags as the IDH path above. InstPost takes
                    ' strDetInstPost, which is Y only for an existing entry at index 5.
                    Case Is = 5
                        Call FnAssignToDS(DsDet(Indx), "InstPost", strDetInstPost, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")
                        'Call the DB Library
                        ObjIDHilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjIDHilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case Is = 6
                        'THIS CALL IS TO HANDLE SUNDRY LDGR ENTRIES IN  IBT TRANSACTIONS
                        Call FnAssignToDS(DsHdr(Indx), "ShowToHO", strShwToHO, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "ShowToResBr", strShwToResBr, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "ResEntry", strResEntry, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "OrgEntry", strOrgEntry, 0, "N")
                        Call FnAssignToDS(DsDet(Indx), "InstPost", strDetInstPost, 0, "N")
                        'Call the DB Library
                        ObjIBTilp.ScrXmlCaption = strSchemaCaptn
                        strRtData = ObjIBTilp.FnInsertInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                End Select
            End If
            ' Slot 3 always reports whether the instrument post took place. For example, a
            ' challan-printed entry without auto-credit returns {handler slot 0, handler slot 1,
            ' "N", "N"}, because the balance override below replaces slot 2.
            If strAppTg = "Y" Then
                strReturnValue(0) = strRtData(0)
                strReturnValue(1) = strRtData(1)
                strReturnValue(2) = strRtData(2)
                strReturnValue(3) = strInstPost
            Else
                strReturnValue(0) = "-1"
                strReturnValue(1) = ""
                strReturnValue(2) = strRtData(2)
                strReturnValue(3) = strInstPost
            End If
            ' A suppressed balance update overrides whatever the handler put in slot 2.
            If strBaln = "N" Then
                strReturnValue(2) = strBaln
            End If

            Return strReturnValue
        Catch
            Throw
        End Try
    End Function
End Class
