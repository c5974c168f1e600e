Imports WELNONOFRW.FRW
Imports TTDACCTBAL
Imports Microsoft.VisualBasic
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TTDDRYM_DAL
Imports TTDBNKSTLDLL
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Web.Mail
Imports WELNONO.DAL_WELNONO
Imports TTDTXNRTV
Imports TTDDLACC.clsDDLoanAccount
Imports WELNONOFRW.FRW.TTXMLMessage


Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Builds the posting XML for one header row: it picks the ledger, makes sure a transaction ID
    ''' exists, loads the GL head XML, then calls that ledger's helper object for header, detail
    ''' and, when the flags allow, FAS XML. Results come back only through the ByRef arguments
    ''' strTxnID, strLedgr, strHdrXML, strDetXML and strFASXML. The function never sets a return
    ''' value, so it returns Nothing. Class fields such as strBOXml, strAppTag, strAutoCr, IsExists,
    ''' strMnuId and strJVNo must be set before the call.
    ''' </summary>
    Private Function FnGetLdgrXml(ByRef strTxnID As String, ByRef strLedgr As String, ByRef strHdrXML As String, ByRef strDetXML As String, ByRef strFASXML As String, _
                                  ByVal intHdrRws As Integer, ByVal dsHdrDet As DataSet, ByVal strUnqID As String, _
                                  ByVal strOprBrID As String, ByVal strBusnDt As String, ByVal strMnLdgr As String)
        Try
            Dim strTxnRdFrm As String, strArr(2) As String
            ' Row intHdrRws of the first table must exist and carry GrdRecStatus, TxnID and
            ' HdrUnqID. The status is kept in a class field and tested in the transaction ID check
            ' below.
            strGrdRecStatus = dsHdrDet.Tables(0).Rows(intHdrRws).Item("GrdRecStatus")
            strTxnID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("TxnID")
            ' VAULT is built as CSH and SUN as INT, while strMnLdgr keeps the original value for
            ' the later checks. For example, VAULT gives strLedgr CSH and strTxnRdFrm CSHTXN,
            ' which is the purpose passed to FnRtnTxnID.
            If strMnLdgr = "VAULT" Then
                strLedgr = "CSH"
            ElseIf strMnLdgr = "SUN" Then
                strLedgr = "INT"
            Else
                strLedgr = strMnLdgr
            End If
            strTxnRdFrm = strLedgr & "TXN"

            ' A new transaction ID is fetched when none came in or the row status is NI. It is
            ' also fetched when strIDHFetch is Y and strAppTag is not Y, provided strMnLdgr is
            ' exactly CSH or IsChlnPrnt is Y. A VAULT input does not meet the CSH term, because
            ' the test reads strMnLdgr. In every other case the incoming strTxnID is reused.
            If strTxnID = "" Or (strGrdRecStatus = "NI") Or (strIDHFetch = "Y" And strMnLdgr = "CSH" And strAppTag <> "Y") Or (strIDHFetch = "Y" And IsChlnPrnt = "Y" And strAppTag <> "Y") Then
                FnRtnTxnID(strTxnID, strUnqID, strTxnRdFrm)
            End If
            ' The class's own Fn_SAM_sSelGLHeadDetls is used only when strMnLdgr is exactly CSH;
            ' VAULT and every other ledger go through objBnkSys. Only a -1 status in the first
            ' element replaces strGLHeadXML, so on any other status the earlier value stays and is
            ' passed to the generators.
            If strMnLdgr = "CSH" Then
                StrLclRet = Fn_SAM_sSelGLHeadDetls(strUnqID, strOprID, strSetlmntID, "")
                If StrLclRet(0) = "-1" Then
                    strGLHeadXML = StrLclRet(1)
                End If
            Else
                StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUnqID, strOprID, strSetlmntID)
                If StrLclRet(0) = "-1" Then
                    strGLHeadXML = StrLclRet(1)
                End If
            End If

            Select Case strLedgr
                Case "CSH", "VAULT"
                    Dim objBoDs As DataSet, dblTxnAmt As Double
                    ' intMnLdgr records a numeric code per ledger in a class field: 1 CSH, 2 BRS,
                    ' 3 DEP, 4 LON, 6 IBT, 7 FAM, 8 INS, 9 CUS, 10 INT and SUN.
                    intMnLdgr = 1
                    ObjDEPilp.ScrXmlCaption = strSchemaCaptn
                    strHdrXML = ObjCSHilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    objBoDs = New DataSet
                    ' The BO XML must parse to a table with at least one row. VB's And does not
                    ' short-circuit, so Rows(0) is read in the next test even when strMnuId is not
                    ' HM4_ABB, and an empty result throws.
                    objBoDs = objTdll.FnXMLToDS(strBOXml, "")
                    ' Menu HM4_ABB with OprID 20 or 46 selects the _Cshh detail generator, which
                    ' also receives dblTxnAmt. Every other combination uses the plain generator.
                    If strMnuId = "HM4_ABB" And (objBoDs.Tables(0).Rows(0).Item("OprID") = "20" Or objBoDs.Tables(0).Rows(0).Item("OprID") = "46") Then
                        strDetXML = ObjCSHilp.FnGenInsLdgrDet_Cshh(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), dblTxnAmt)
                    Else
                        strDetXML = ObjCSHilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))
                    End If

                    ' The first FAS branch is taken when strAppTag is Y and either strAutoCr is
                    ' not N while IsExists is not Y, or strAutoCr is N while IsExists is Y. AutoCr
                    ' Y with IsExists N or blank lands here. AutoCr Y with IsExists Y, or AutoCr N
                    ' with IsExists N, goes to the second branch. AutoCr N with IsExists blank
                    ' matches neither, so strFASXML is left as passed in.
                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        If strAppTag = "Y" And strMnuId = "HM4_ABB" And (objBoDs.Tables(0).Rows(0).Item("OprID") = "20" Or objBoDs.Tables(0).Rows(0).Item("OprID") = "46") Then
                            ' strFASXML receives only what GetTagValue returns for the NewDataSet
                            ' tag, not the generator's whole output.
                            strFASXML = clsXMLMessage.GetTagValue(ObjCSHilp.FnGenFASInsLdgrDet_Csh(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo, dblTxnAmt), "NewDataSet")
                        Else
                            strFASXML = clsXMLMessage.GetTagValue(ObjCSHilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                        End If
                    ElseIf strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "N") Or (strAutoCr = "N" And IsExists = "N")) Then
                        ' In the second branch only HM4_ABB builds FAS XML, and only when
                        ' TxnAmount is above 20000. An amount of 25000 is passed to the _Csh
                        ' generator. An amount of exactly 20000 leaves strFASXML as the caller
                        ' passed it.
                        If strAppTag = "Y" And strMnuId = "HM4_ABB" Then
                            Dim dblTranAmt As Double
                            ' The DataRow value is converted to Double implicitly, so a null or
                            ' non-numeric TxnAmount throws.
                            dblTranAmt = objBoDs.Tables(0).Rows(0).Item("TxnAmount")
                            If dblTranAmt > 20000 Then
                                strFASXML = clsXMLMessage.GetTagValue(ObjCSHilp.FnGenFASInsLdgrDet_Csh(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo, dblTranAmt), "NewDataSet")
                            End If
                        End If
                    End If

                    ' Each matched case leaves the function here. A ledger not listed falls
                    ' through the Select with only strTxnID, strLedgr and the class fields
                    ' updated, and the XML outputs unchanged.
                    Exit Function
                Case "BRS"

                    intMnLdgr = 2
                    ' The BRS detail generator also takes strUnqID and strOprBrID. BRS has no
                    ' second FAS branch, so with AutoCr Y and IsExists Y its strFASXML is not
                    ' touched.
                    strHdrXML = ObjBRSilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    strDetXML = ObjBRSilp.FnGenInsLdgrDet(strUnqID, strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID)

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjBRSilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "DEP"
                    intMnLdgr = 3
                    ObjDEPilp.ScrXmlCaption = strSchemaCaptn
                    strHdrXML = ObjDEPilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    ' For DM401_ABB and DM410_ABB a non-zero ABB_Charges in the BO XML switches to
                    ' the _ABB generators. CDbl throws on a null value, so for these menus the
                    ' column must hold a number.
                    If strMnuId = "DM401_ABB" Or strMnuId = "DM410_ABB" Then
                        Dim objBoDs As DataSet, dblTxnAmt As Double
                        objBoDs = New DataSet
                        objBoDs = objTdll.FnXMLToDS(strBOXml, "")
                        If CDbl(objBoDs.Tables(0).Rows(0).Item("ABB_Charges")) <> 0 Then
                            strDetXML = ObjDEPilp.FnGenInsLdgrDet_ABB(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))
                        Else
                            strDetXML = ObjDEPilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))
                        End If
                    Else
                        strDetXML = ObjDEPilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))
                    End If

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        If strAppTag = "Y" And (strMnuId = "DM401_ABB" Or strMnuId = "DM410_ABB") Then
                            Dim objBoDs As DataSet, dblTxnAmt As Double
                            objBoDs = New DataSet
                            objBoDs = objTdll.FnXMLToDS(strBOXml, "")
                            ' The FAS choice repeats the same ABB_Charges test as the detail
                            ' choice, so the detail and FAS XML always come from the matching _ABB
                            ' or plain pair.
                            If CDbl(objBoDs.Tables(0).Rows(0).Item("ABB_Charges")) <> 0 Then
                                strFASXML = clsXMLMessage.GetTagValue(ObjDEPilp.FnGenFASInsLdgrDet_ABB(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                            Else
                                strFASXML = clsXMLMessage.GetTagValue(ObjDEPilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                            End If
                        Else
                            strFASXML = clsXMLMessage.GetTagValue(ObjDEPilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                        End If
                    ElseIf strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "N") Or (strAutoCr = "N" And IsExists = "N")) Then
                        ' In the second DEP branch only the two ABB menus build FAS XML, and only
                        ' when TxnAmount exceeds 20000, using _ABBCsh with that amount. Other DEP
                        ' menus get no FAS XML on this path.
                        If strAppTag = "Y" And (strMnuId = "DM401_ABB" Or strMnuId = "DM410_ABB") Then
                            Dim objBoDs As DataSet, dblTxnAmt As Double
                            objBoDs = New DataSet
                            objBoDs = objTdll.FnXMLToDS(strBOXml, "")
                            dblTxnAmt = objBoDs.Tables(0).Rows(0).Item("TxnAmount")
                            If dblTxnAmt > 20000 Then
                                strFASXML = clsXMLMessage.GetTagValue(ObjDEPilp.FnGenFASInsLdgrDet_ABBCsh(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo, dblTxnAmt), "NewDataSet")
                            End If
                        End If
                    End If

                    Exit Function
                Case "LON"
                    intMnLdgr = 4
                    ObjLONilp.ScrXmlCaption = strSchemaCaptn
                    strHdrXML = ObjLONilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    ' LON, IBT, FAM, INS and CUS follow the same pattern: header, then detail,
                    ' then FAS only under the first flag combination.
                    strDetXML = ObjLONilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjLONilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "IBT"
                    ' No case in this Select assigns the code 5.
                    intMnLdgr = 6

                    strHdrXML = ObjIBTilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    strDetXML = ObjIBTilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjIBTilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "FAM"
                    intMnLdgr = 7
                    strHdrXML = ObjFAMilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    strDetXML = ObjFAMilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjFAMilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "INS"
                    intMnLdgr = 8
                    strHdrXML = ObjINSilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    strDetXML = ObjINSilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjINSilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "CUS"
                    intMnLdgr = 9
                    strHdrXML = ObjCUSilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID)
                    strDetXML = ObjCUSilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjCUSilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
                Case "INT", "SUN"
                    intMnLdgr = 10
                    ' The INT generator alone also receives strMnLdgr. SUN and INT rows share
                    ' detail and FAS generation, but the header call can still tell them apart.
                    strHdrXML = ObjINTilp.FnRtnHdrXmlString(strUnqID, intHdrRws, dsHdrDet, intInsGrpID, strAppTag, strTxnID, strFASTxnID, strOprBrID, strJVNo, strOprID, strBusnDt, strLogDt, strUserID, strCyID, strMnLdgr)
                    strDetXML = ObjINTilp.FnGenInsLdgrDet(strBOXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"))

                    If strAppTag = "Y" And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                        strFASXML = clsXMLMessage.GetTagValue(ObjINTilp.FnGenFASInsLdgrDet(strBOXml, strGLHeadXML, dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID"), strOprBrID, strJVNo), "NewDataSet")
                    End If

                    Exit Function
            End Select
        Catch
            ' The exception is rethrown unchanged. ByRef outputs already assigned, such as
            ' strTxnID and strLedgr, keep their new values when a later step fails.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Gets a transaction ID in two steps. FuncGetTxnID is called first, and only on a -1 status is
    ''' FuncSetTxnID called with the third element of that result. strTxnID takes the second element
    ''' of the second result only if both calls return -1; otherwise the caller's value stays.
    ''' </summary>
    Private Function FnRtnTxnID(ByRef strTxnID As String, ByVal strUnqID As String, ByVal strPurp As String)
        Try
            ' The call uses the class-level strOprBrID and strBusnDt, not the parameters of the
            ' same names in FnGetLdgrXml. It also overwrites the shared StrRet array.
            StrRet = objBnkSys.FuncGetTxnID(strUnqID, strPurp, strOprBrID, strBusnDt)
            If StrRet(0) = "-1" Then
                StrRet = objBnkSys.FuncSetTxnID(strUnqID, strPurp, strOprBrID, StrRet(2), strBusnDt)
                If StrRet(0) = "-1" Then
                    strTxnID = StrRet(1)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

End Class
