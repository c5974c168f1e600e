' This user control's functions back AJAX requests for a product's charges, grid headers and
' settlement options. FnAppendChrgsForAJAX reads an application's XML, picks the amount to charge,
' gets the charge rows from FnChrgRoutineForAJAX, and writes each charge into the option rows with
' the same OptnTypeID. FuncRtnHeaderForAJAX joins grid XML fetched for an operation into one
' header string and keeps the joined XML in the StrGrdXMl field. FnCheckSetlmntOptnCntForAJAX
' passes its arguments to the settlement option lookup. Both charge functions end in one
' SAM_sChrgRoutine call whose parameters are passed in a fixed order.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Convert
Imports System.Math
Imports System.Xml
Imports System.Web

Imports TTUtils.CustomFormatter
Imports TTUtils.UserCookie

Imports TTClasses

Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Holds the last result of FnCheckSetlmntOptnCntForAJAX, so it is shared by calls made on the
    ''' same control instance.
    ''' </summary>
    Dim strResult As String
    ''' <summary>
    ''' Holds the grid XML last joined by FuncRtnHeaderForAJAX; each call that finds a grid row
    ''' overwrites it.
    ''' </summary>
    Dim StrGrdXMl As String
    Public Enum TTYesNo
        Yes = 1
        No = 0
    End Enum

    ''' <summary>
    ''' Returns a new DataSet parsed from GetActualApp with the charge for row intChrg of DsChrg
    ''' written in; the DataSets passed in are left unchanged.
    ''' </summary>
    Public Function FnAppendChrgsForAJAX(ByVal StrUnqID As String, ByVal GetMnuID As String, ByVal DsChrg As DataSet, ByVal intChrg As Integer, ByVal GetActualApp As String, ByVal GetPrdID As String, ByVal TxnAmount As String) As DataSet
        Dim TotChrgs As Double
        Dim strUpdtedChrgs As String
        Dim DsChrgs1 As New DataSet
        Dim DsChrg1 As New DataSet
        Dim dschrgtot As New DataSet
        Dim dsActDet As New DataSet
        Dim StrNewApp As String
        Dim loanamount As Double
        Dim PrdIDtmp As String
        Dim i As Integer
        Dim j As Integer
        Dim strUpdtdChrgs As String
        Try
            StrNewApp = GetActualApp
            dsActDet = objTDll.FnXMLToDS(GetActualApp, "")
            ' The product comes from the first row of the first table, so an application XML with
            ' no rows throws here.
            PrdIDtmp = dsActDet.Tables(0).Rows(0).Item("PrdID")
            ' For product "2011" with a typed amount, the charge is worked out on TxnAmount; an
            ' empty amount falls through to the menu test or to the stored Amt.
            If PrdIDtmp = "2011" And TxnAmount <> "" Then
                dschrgtot = FnChrgRoutineForAJAX(StrUnqID, GetPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), CType(TxnAmount, Double), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"), 0, "")
            ElseIf GetMnuID = "LM26" Or GetMnuID = "HM20" Or GetMnuID = "LM26_ABB" Or GetMnuID = "HM20_ABB" Then
                ' For these menus an empty amount is charged as zero rather than failing the
                ' conversion to Double.
                If TxnAmount = "" Then
                    TxnAmount = 0
                Else
                    TxnAmount = TxnAmount
                End If
                dschrgtot = FnChrgRoutineForAJAX(StrUnqID, GetPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), CType(TxnAmount, Double), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"), 0, "")
            Else
                ' In every other case the amount is the Amt column of the charge row itself. In
                ' all three branches the branch is passed as 0 and the account as "".
                dschrgtot = FnChrgRoutineForAJAX(StrUnqID, GetPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), CType(DsChrg.Tables(0).Rows(intChrg).Item("Amt"), Double), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"), 0, "")
            End If
            ' Parsing the XML again gives a copy to edit, apart from dsActDet.
            DsChrgs1 = objTDll.FnXMLToDS(StrNewApp, "")
            ' Each returned charge row is checked against every application row; only rows with an
            ' equal OptnTypeID change.
            For i = 0 To dschrgtot.Tables(0).Rows.Count - 1
                For j = 0 To DsChrgs1.Tables(0).Rows.Count - 1
                    strUpdtdChrgs = "AcctID='" & DsChrgs1.Tables(0).Rows(j).Item("AcctID") & "' and BrID='" & DsChrgs1.Tables(0).Rows(j).Item("BrID") & "' And PrdID='" & DsChrgs1.Tables(0).Rows(j).Item("PrdID") & "' AND OverDueAmt='" & CDbl(dschrgtot.Tables(0).Rows(0).Item("ChrgAmt")) & "' AND OptnTypeID='" & dschrgtot.Tables(0).Rows(0).Item("OptnTypeID") & "'"
                    If dschrgtot.Tables(0).Rows(i).Item("OptnTypeID") = DsChrgs1.Tables(0).Rows(j).Item("OptnTypeID") Then
                        ' The amounts are zeroed before the charge is added, so the row ends with
                        ' OptnAmt 0 and the other four amounts equal to the charge. A charge of
                        ' 150 sets OverDueAmt, PendAmt, PrevDueAmt and PrevPendingAmt to 150. If
                        ' two charge rows share an OptnTypeID, the later one replaces the earlier
                        ' instead of adding to it.
                        DsChrgs1.Tables(0).Rows(j).Item("OptnAmt") = 0
                        DsChrgs1.Tables(0).Rows(j).Item("OverDueAmt") = 0
                        DsChrgs1.Tables(0).Rows(j).Item("PrevDueAmt") = 0
                        DsChrgs1.Tables(0).Rows(j).Item("PendAmt") = 0
                        DsChrgs1.Tables(0).Rows(j).Item("PrevPendingAmt") = 0

                        DsChrgs1.Tables(0).Rows(j).Item("OverDueAmt") = CDbl(DsChrgs1.Tables(0).Rows(j).Item("OverDueAmt")) + CDbl(dschrgtot.Tables(0).Rows(i).Item("ChrgAmt"))

                        DsChrgs1.Tables(0).Rows(j).Item("PendAmt") = CDbl(DsChrgs1.Tables(0).Rows(j).Item("PendAmt")) + CDbl(dschrgtot.Tables(0).Rows(i).Item("ChrgAmt"))

                        DsChrgs1.Tables(0).Rows(j).Item("PrevDueAmt") = CDbl(DsChrgs1.Tables(0).Rows(j).Item("PrevDueAmt")) + CDbl(dschrgtot.Tables(0).Rows(i).Item("ChrgAmt"))
                        DsChrgs1.Tables(0).Rows(j).Item("PrevPendingAmt") = CDbl(DsChrgs1.Tables(0).Rows(j).Item("PrevPendingAmt")) + CDbl(dschrgtot.Tables(0).Rows(i).Item("ChrgAmt"))
                    End If

                Next
            Next
            Return DsChrgs1
        Catch ex As Exception
            ' Rethrows the same exception with its stack trace intact.
            Throw
        End Try

    End Function
    Public Function FuncRtnHeaderForAJAX(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String) As String
        Dim StrHdr As String
        Dim StrProcessed As String
        Dim DrOpr As DataSet
        Dim dscol As DataColumn
        Dim StrXML As XmlDocument
        Dim tempDS As DataSet
        Dim StrHeader As String
        Dim StrHeaders As String
        Dim StrXtraHdrs As String
        Dim XMLEle As String
        Dim XMLFld As String
        Dim DelTbl As XmlNodeList
        Dim fldcnt As Integer
        Dim XmlTbl As XmlNodeList
        Try
            StrXML = New XmlDocument
            DrOpr = New DataSet
            ' When Operation is empty, or no grid row is found, StrHdr is never assigned and the
            ' function returns Nothing.
            If Operation <> "" Then
                DrOpr = objBusnOptn.Fn_SAM_sGetGridXML(StrSessionID, Operation, GetMnuID)
                If DrOpr.Tables.Count <> 0 Then
                    If DrOpr.Tables(0).Rows.Count <> 0 Then
                        ' The three XML parts are joined under one NewDataSet root so they parse
                        ' as a single document.
                        StrGrdXMl = "<NewDataSet>" & DrOpr.Tables(0).Rows(0).Item("XMLDet1") & "  " & DrOpr.Tables(0).Rows(0).Item("XMLDet2") & "  " & DrOpr.Tables(0).Rows(0).Item("XMLDet3") & "</NewDataSet>"
                        ' Throws here if the joined parts are not well-formed XML, before any
                        ' header is built.
                        StrXML.LoadXml(StrGrdXMl)
                        StrHdr = "<XMLID>" & DrOpr.Tables(0).Rows(0).Item("XMLID") & "</XMLID>"
                        StrHdr = StrHdr & "<XMLISLAND>" & StrGrdXMl & "</XMLISLAND>"
                        StrProcessed = StrGrdXMl

                        tempDS = New DataSet
                        tempDS = objTDll.FnXMLToDS(StrProcessed, "")
                        ' Mapping every column to Element makes GetXml write each value as a child
                        ' element instead of an attribute.
                        For Each dscol In tempDS.Tables(0).Columns
                            dscol.ColumnMapping = MappingType.Element
                        Next
                        ' The header holds three parts in order: the XMLID, the raw grid XML as an
                        ' island, and the reshaped column XML in HdrCol.
                        StrHdr = StrHdr & "<HdrCol>" & tempDS.GetXml & "</HdrCol>"
                    End If
                End If
            End If
            Return StrHdr
        Catch
            Throw
        End Try
    End Function

    Public Function FnCheckSetlmntOptnCntForAJAX(ByVal StrSessionID As String, ByVal Operation As String, ByVal BrID As String, ByVal GetMnuID As String) As String
        Dim DrOprDet As New DataSet
        Dim StrReturnXML As String
        Try
            StrReturnXML = ""
            ' The result is also kept in strResult as well as being returned.
            strResult = objBusnOptn.Fn_SAM_sSelOprsSetlmntOptns(StrSessionID, Operation, BrID, GetMnuID)

            Return strResult
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works out one charge of the product on an amount (SAM_sChrgRoutine): one row with ChrgAmt, the
    ''' charge, and OptnTypeID, the option type that carries it.
    ''' </summary>
    Public Function FnChrgRoutine(ByVal StrUnqID As String, ByVal GetPrdID As String, ByVal PrdChrgID As Object, ByVal Amt As Object, ByVal Yrs As Object, ByVal Mnths As Object, ByVal Days As Object, ByVal CalcDays As Object) As DataSet
        ' Uses the BrID and GetAcctID members of the class as the branch and account.
        Return FnChrgRoutineForAJAX(StrUnqID, GetPrdID, PrdChrgID, Amt, Yrs, Mnths, Days, CalcDays, BrID, GetAcctID)
    End Function

    ''' <summary>
    ''' FnChrgRoutine for a branch and account that the caller names.
    ''' </summary>
    Public Function FnChrgRoutineForAJAX(ByVal StrUnqID As String, ByVal GetPrdID As String, ByVal PrdChrgID As Object, ByVal Amt As Object, ByVal Yrs As Object, ByVal Mnths As Object, ByVal Days As Object, ByVal CalcDays As Object, ByVal BrID As Object, ByVal GetAcctID As String) As DataSet
        ' Items are added in the order the stored procedure reads its parameters. Reordering these
        ' lines would shift every later value into the wrong parameter.
        Dim colChrg As New Collection
        colChrg.Add(GetPrdID)
        colChrg.Add(PrdChrgID)
        colChrg.Add(Amt)
        colChrg.Add(Yrs)
        colChrg.Add(Mnths)
        colChrg.Add(Days)
        colChrg.Add(CalcDays)
        colChrg.Add(BrID)
        colChrg.Add(GetAcctID)
        Return objTxn.FuncSPRtnDS(StrUnqID, "SAM_sChrgRoutine", colChrg)
    End Function
End Class
