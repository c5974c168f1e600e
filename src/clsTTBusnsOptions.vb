Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail

''' <summary>
''' Builds grid markup and approval splits for business screens; each grid column entry has the form
''' "header:width:align:field".
''' </summary>
Public Class clsTTBusnsOptions

    Private objTxn As New DAComCon
    Private objBConfg As New CBS_Config
    Private objTDll As New StrManip

    Private strConn As String 'MainBranch Data Connection

    Private p_Result As String
    Private colParam As Collection
    Private colParamName As Collection

    Private dswaiver As DataSet
    Private dsBusn As DataSet
    Private dsHdrDet As DataSet

    'Functions


    Public Function FnGetAppropriation(ByVal strScrID As String, ByVal strOprID As String, ByVal strBrID As String, ByVal intAmt As Integer) As String
        Try

            Dim introws As Integer 'Applicable Approval Rows
            colParam = New Collection
            colParam.Add(strScrID)
            colParam.Add(strOprID)
            colParam.Add(strBrID)
            dswaiver = objTxn.FuncSPRtnDS("BOPT_" & Guid.NewGuid().ToString(), "SAM_sSelApprvLvl", colParam)

            ' Each approver row gets an equal share of intAmt. The / yields a Double that is
            ' rounded back into the Integer, so 1000 across 3 rows gives 333 per row, and the
            ' shares need not add up to the original amount.
            If dswaiver.Tables(0).Rows.Count <> 0 Then
                introws = dswaiver.Tables(0).Rows.Count
            End If

            'Algorithm
            '3.Baesed on rows we need to find no of execs reqd to approve & amount each should approve

            intAmt = intAmt / introws

            'Add a column with amt for each row
            Dim clmn As DataColumnCollection = dswaiver.Tables(0).Columns
            ' Added without a type, so ApprAmount is a String column and each share is stored as
            ' text.
            clmn.Add("ApprAmount")

            'Assign Amount to each row
            For i As Integer = 0 To dswaiver.Tables(0).Rows.Count - 1
                dswaiver.Tables(0).Rows(i).Item("ApprAmount") = intAmt
            Next

            Return objTDll.FnDSToXML(dswaiver)

        Catch
            Throw
        End Try
    End Function


    ' Description:	Function to build column expressiom for myGrid centrally 
    Public Function Fn_BuildClmStr(ByVal BusnsColumns As String) As String
        ' Expands each "header:width" pair to "header:width:Left:header,"; for example
        ' "AcctNo:100px" becomes "AcctNo:100px:Left:AcctNo,". Every entry needs a colon, or
        ' arr2(1) raises IndexOutOfRangeException. The result ends with a comma.
        Try
            Dim strClms As String = ""
            Dim arr1() As String = BusnsColumns.Split(",")
            Dim arr2() As String
            For counter As Integer = 0 To UBound(arr1)
                arr2 = arr1(counter).Split(":")
                strClms = strClms & arr2(0) & ":" & arr2(1) & ":Left:" & arr2(0) & ","
            Next

            Return strClms

        Catch
            Throw
        End Try
    End Function

    ' Description:	Function to genrate datagrid script using comma separated column header:columnwidth string
    Public Function Fn_BOCtrlXML(ByVal StrBOCtrl As String, ByVal StrBusnsColmns As String, ByVal StrDataSrc As String, Optional ByVal strUsrid As String = Nothing, Optional ByVal strLang As String = Nothing, Optional ByVal strCmnGrdHdng As Collection = Nothing) As String


        ' Any error inside this block is passed on to the caller as an exception.
        ' An empty column list gives Nothing.
        Try
            Dim i As Integer
            Dim objstr As New StrManip
            Dim strLblCaption As String
            Dim strTbl As String
            Dim arr1() As String
            Dim arr2() As String
            Dim arrDtSrc() As String
            ' This grid always gets a right-aligned LSASRefNo column at the end, so that column
            ' counts in UBound(arr1) and takes the last-column caption rule below.
            If StrBOCtrl = "TTBLnClosure_GrdTrans" Then
                StrBusnsColmns = StrBusnsColmns & ",LSASRefNo:200px:Right:LSASRefNo"
            End If
            If StrBusnsColmns <> "" Then
                arr1 = Split(StrBusnsColmns, ",", , vbBinaryCompare)
                ' When captions are translated, arrDtSrc(3) supplies the resource prefix, so the
                ' data source then needs at least four underscore-separated parts.
                arrDtSrc = Split(StrDataSrc, "_", , vbBinaryCompare)

                ' The first header cell is a fixed 20px selector column. The expression() styles,
                ' read only by older Internet Explorer, keep the headers pinned while _GridDiv
                ' scrolls.
                strTbl = "<TABLE id='" & StrBOCtrl & "_GridTable' class='FGTABLE'  dataSrc='" & StrDataSrc & "' > " & _
                         "<thead > " & _
                         "<TR> " & _
                         "<th class='FGTHlocked' style='WIDTH:20px; TOP: expression(document.getElementById(""" & StrBOCtrl & "_GridDiv"").scrollTop-2); LEFT: expression(document.getElementById(""" & StrBOCtrl & "_GridDiv"").scrollLeft);' > " & _
                         "<input type=""hidden"" value=""" & StrBOCtrl & "_GridDiv"" id=""hdnCurGrd"" NAME=""hdnCurGrd"">   </th> "
                For i = 0 To UBound(arr1)
                    If strUsrid Is Nothing Then


                        arr2 = Split(arr1(i), ":", , vbBinaryCompare)
                        strTbl = strTbl & "<th  class='FGTH' style='Width:" & arr2(1) & "; TOP: expression(document.getElementById(""" & StrBOCtrl & "_GridDiv"").scrollTop-2)';>  " & arr2(0) & "</th>"
                    Else
                        arr2 = Split(arr1(i), ":", , vbBinaryCompare)
                        ' A missing language also takes this branch, because Nothing compares
                        ' equal to an empty string, not to en-US.
                        If strLang <> "en-US" Then

                            ' The first four columns and the last one use shared BOCOM_ captions;
                            ' the others are looked up under the screen's own prefix.
                            If i = 0 Or i = 1 Or i = 2 Or i = 3 Or i = UBound(arr1) Then
                                strLblCaption = objstr.FNReadResource("BOCOM_" & arr2(3), strLang, "CAPTION")
                            Else
                                strLblCaption = objstr.FNReadResource(arrDtSrc(3) & "_" & arr2(3), strLang, "CAPTION")
                            End If

                            strTbl = strTbl & "<th  class='FGTH' style='Width:" & arr2(1) & "; TOP: expression(document.getElementById(""" & StrBOCtrl & "_GridDiv"").scrollTop-2)';>  " & strLblCaption & "</th>"

                        Else


                            strTbl = strTbl & "<th  class='FGTH' style='Width:" & arr2(1) & "; TOP: expression(document.getElementById(""" & StrBOCtrl & "_GridDiv"").scrollTop-2)';>  " & arr2(0) & "</th>"
                        End If

                    End If
                Next
                ' There is one template row. Each span is bound through dataFld to the fourth part
                ' of its entry, so every entry must have four parts.
                strTbl = strTbl & "</TR> </thead>" & _
                         " <TBODY> <tr> <td class='FGTD' style='WIDTH:20px'><Input Type = button Value='.' onclick = selectGridRow('" & StrBOCtrl & "'); style='height: 18Px;font-size=5Pt' >  </td>"
                For i = 0 To UBound(arr1)
                    arr2 = Split(arr1(i), ":", , vbBinaryCompare)


                    strTbl = strTbl & "<td class='FGTD' align=" & arr2(2) & " style='Width:" & arr2(1) & "';><span dataFld=" & arr2(3) & "></span></td> "
                Next

                strTbl = strTbl & "</tr> </TBODY>"
                ' Footer spans get the id control_field, so a field listed twice would give two
                ' elements with the same id.
                strTbl = strTbl & "<tfoot>"
                strTbl = strTbl & "<tr class='FGTRTOT'>"
                strTbl = strTbl & "<td width='20px' class='FGBTMlocked' > </td>"
                For i = 0 To UBound(arr1)


                    arr2 = Split(arr1(i), ":", , vbBinaryCompare)
                    strTbl = strTbl & "<td align=" & arr2(2) & " style ='Width:" & arr2(1) & "; PADDING-RIGHT: 5px; PADDING-LEFT: 2px; FONT-SIZE: 12px; PADDING-BOTTOM: 2px; BORDER-LEFT: silver 1px solid; PADDING-TOP: 2px; BORDER-BOTTOM: silver 1px solid; TEXT-ALIGN: right'>" & _
                                ("<span id='" & StrBOCtrl & "_" & arr2(3) & "'>  </span></td> ")

                Next
                strTbl = strTbl & "</tr></tfoot></TABLE> "

                Return strTbl
            End If

            Return strTbl
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The settlement options of an operation at a branch and menu (SAM_sSelOprsSetlmntOptns), as the
    ''' XML of their rows: SetlmntID, SetlmntName, GLHeadIdCD, GLHeadID, GLHeadGrp, AutoCr, IDHID, VchType.
    ''' </summary>
    Public Function Fn_SAM_sSelOprsSetlmntOptns(ByVal StrSessionID As String, ByVal Operation As String, ByVal BrID As String, ByVal GetMnuID As String) As String
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add(BrID)
        colParam.Add(GetMnuID)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelOprsSetlmntOptns", colParam).GetXml()
    End Function

    ''' <summary>
    ''' One settlement option of the operation and menu (SAM_sSelOptionName), as the XML of its row
    ''' with the columns of Fn_SAM_sSelOprsSetlmntOptns.
    ''' </summary>
    Public Function Func_SAM_sSelOptionName(ByVal StrSessionID As String, ByVal StlOption As String, ByVal Operation As String, ByVal GetMnuID As String) As String
        colParam = New Collection
        colParam.Add(StlOption)
        colParam.Add(Operation)
        colParam.Add(GetMnuID)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelOptionName", colParam).GetXml()
    End Function

    ''' <summary>
    ''' "Y" when the option is open for entry on the menu, else "N" (SAM_sSelEntryAllowed).
    ''' </summary>
    Public Function Fn_SAM_sSelEntryAllowed(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal StlOption As String) As String
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add(GetMnuID)
        colParam.Add(StlOption)
        Return CStr(objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelEntryAllowed", colParam).Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' True when the option is mapped to the screen's own fields (SAM_sSelOptnFrmUIMap).
    ''' </summary>
    Public Function FnSAM_sSelOptnFrmUIMap(ByVal StrSessionID As String, ByVal GetMnuID As String, ByVal Operation As String, ByVal StlOption As String) As Boolean
        colParam = New Collection
        colParam.Add(GetMnuID)
        colParam.Add(Operation)
        colParam.Add(StlOption)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelOptnFrmUIMap", colParam).Tables(0).Rows.Count > 0
    End Function

    ''' <summary>
    ''' The general-ledger heads of the operation (SAM_sSelOprsOptions for every option): GLHeadName,
    ''' MainHead, WaiveAllowed, Default, OptnTypeID.
    ''' </summary>
    Public Function Fn_SAM_sSelOprsOptions(ByVal StrSessionID As String, ByVal Operation As String) As DataSet
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add("")
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelOprsOptions", colParam)
    End Function

    ''' <summary>
    ''' The grid and header definition of the operation on the menu (SAM_sGetGridXML): XMLDet1,
    ''' XMLDet2 and XMLDet3, the parts of its XML, and XMLID, the id of its data island.
    ''' </summary>
    Public Function Fn_SAM_sGetGridXML(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String) As DataSet
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add(GetMnuID)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sGetGridXML", colParam)
    End Function

    ''' <summary>
    ''' "Y" when the operation on the menu posts to a write-off account, else "N" (SAM_sSelWOAcct).
    ''' </summary>
    Public Function Fn_SAM_sSelWOAcct(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String) As String
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add(GetMnuID)
        Return CStr(objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelWOAcct", colParam).Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' The charges of the option for the account (SAM_sGetChrgs), as the XML of their rows: PrdChrgID,
    ''' Amt, Yrs, Mnths, Days, CalcDays, IsAdjChrg, AllowSingleTime, ChrgBOID, OprtnName, PrdID, AcctID.
    ''' </summary>
    Public Function Fn_SAM_sGetChrgs(ByVal StrUnqID As String, ByVal GetMnuID As String, ByVal Operation As String, ByVal StlOption As String, ByVal BrID As String, ByVal GetPrdID As String, ByVal GetAcctID As String, ByVal GetBusnsDt As String, ByVal TxnAmount As String) As String
        colParam = New Collection
        colParam.Add(GetMnuID)
        colParam.Add(Operation)
        colParam.Add(StlOption)
        colParam.Add(BrID)
        colParam.Add(GetPrdID)
        colParam.Add(GetAcctID)
        colParam.Add(GetBusnsDt)
        Return objTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetChrgs", colParam).GetXml()
    End Function

    ''' <summary>
    ''' The charges of Fn_SAM_sGetChrgs, with the transaction amount as the amount that percentage
    ''' charges are worked on (SAM_sGetChrgs1).
    ''' </summary>
    Public Function Fn_SAM_sGetChrgs1(ByVal StrSessionID As String, ByVal GetMnuID As String, ByVal Operation As String, ByVal StlOption As String, ByVal BrID As String, ByVal GetPrdID As String, ByVal GetAcctID As String, ByVal GetBusnsDt As String, ByVal TxnAmount As String) As String
        colParam = New Collection
        colParam.Add(GetMnuID)
        colParam.Add(Operation)
        colParam.Add(StlOption)
        colParam.Add(BrID)
        colParam.Add(GetPrdID)
        colParam.Add(GetAcctID)
        colParam.Add(GetBusnsDt)
        colParam.Add(TxnAmount)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sGetChrgs1", colParam).GetXml()
    End Function

    ''' <summary>
    ''' The balance type of a product (SAM_sSelPrdBalnType), or "" for an unknown product.
    ''' </summary>
    Public Function Fn_SAM_sSelPrdBalnType(ByVal StrSessionID As String, ByVal GetPrdID As String) As String
        Return FnRtnValue(StrSessionID, "SAM_sSelPrdBalnType", GetPrdID)
    End Function

    ''' <summary>
    ''' The product of the operation and its type (SAM_sSelOprtnPrdID): PrdID, PrdType. strPrdID, when
    ''' given, picks one of the operation's products.
    ''' </summary>
    Public Function Fn_SAM_sSelOprtnPrdID(ByVal StrSessionID As String, ByVal Operation As String, ByVal strPrdID As String) As DataSet
        colParam = New Collection
        colParam.Add(Operation)
        colParam.Add(strPrdID)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelOprtnPrdID", colParam)
    End Function

    ''' <summary>
    ''' Where an inter-department (IDH) entry stands (SAM_sSelIDHParam): HdrPK, InsGrpID, InsGrpSlNo
    ''' of the entry strIDHPK, of the account strAcctID when one is given.
    ''' </summary>
    Public Function Fn_SAM_sSelIDHParam(ByVal strAcctID As String, ByVal strIDHPK As String) As DataSet
        colParam = New Collection
        colParam.Add(strAcctID)
        colParam.Add(strIDHPK)
        Return objTxn.FuncSPRtnDS("BOPT_" & Guid.NewGuid().ToString(), "SAM_sSelIDHParam", colParam)
    End Function

    ''' <summary>
    ''' The legs of an IDH entry (SAM_sSelIDHDetails), as the XML of one row per general-ledger head
    ''' with the entry's transfer, instrument and option fields.
    ''' </summary>
    Public Function Fn_SAM_sSelIDHDetails(ByVal StrSessionID As String, ByVal GetMnuID As String, ByVal Operation As String, ByVal strHdrID As String, ByVal strInsGrpID As String, ByVal strInsGrpSlNo As String, ByVal GetAcctID As String) As String
        colParam = New Collection
        colParam.Add(GetMnuID)
        colParam.Add(Operation)
        colParam.Add(strHdrID)
        colParam.Add(strInsGrpID)
        colParam.Add(strInsGrpSlNo)
        colParam.Add(GetAcctID)
        Return objTxn.FuncSPRtnDS(StrSessionID, "SAM_sSelIDHDetails", colParam).GetXml()
    End Function

End Class
