' Builds single-line XML strings from ledger DataSets for ledger posting and financial-accounting
' posting. Each public builder keeps only the tables its target needs, removing or renaming tables
' on the DataSet it is handed, then serializes through the shared StrManip instance and strips
' every line break. The two ledger builders then rewrite the markup so each header row sits inside
' its own Ledger/NewDataSet wrapper.
Imports System
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW.WELNONOBase
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Public Class clsIRC_IntRoutine


    Dim p_Result, intResult As Integer
    Dim strUnqID, StrErrMsg As String
    Dim StrRet() As String = New String(2) {}
    Dim StrLclRet() As String = New String(2) {}

    Private colParam, colParamName As Collection
    Dim strLang As String = "en-US"
    Dim dsOM As New DataSet

    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon


    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjInstLdgr As New clsInstLdgrPosting
    Dim objTskSc As New clsTaskStatusUpdation

#Region "FnSetChrgFASPost"
    ''' <summary>
    ''' Function to set the value to post the details into Financial Acunting System
    ''' </summary>
    ''' <param name="FASLdgr"></param>
    ''' <returns>xml string</returns>
    ''' <remarks></remarks>
    Public Function FnSetChrgFASPost(ByVal FASLdgr As DataSet) As String
        Try
            ' Removes from the caller's own DataSet, and throws ArgumentException if either table
            ' is absent; the Catch passes that on unchanged.
            FASLdgr.Tables.Remove("HeaderLdgr")
            FASLdgr.Tables.Remove("DetailLdgr")
            Dim strFASLdgr As String = objTTDepr.FnXMLInAttrFrmt(FASLdgr)
            strFASLdgr = strFASLdgr.Replace(vbCrLf, "")
            strFASLdgr = strFASLdgr.Replace(vbCr, "")
            strFASLdgr = strFASLdgr.Replace(vbLf, "")
            Return strFASLdgr
        Catch
            Throw
        End Try
    End Function

#End Region


    Public Function FnSetChrgLdgrPost(ByVal DsLdgr As DataSet) As String
        Try
            Dim dsRResult As DataSet = New DataSet()
            ' Only TransactionDetails is dropped, again from the caller's DataSet.
            DsLdgr.Tables.Remove("TransactionDetails")
            Dim StrLoanLdgr As String = objTTDepr.FnXMLInAttrFrmt(DsLdgr)
            StrLoanLdgr = StrLoanLdgr.Replace(vbCrLf, "")
            StrLoanLdgr = StrLoanLdgr.Replace(vbCr, "")
            StrLoanLdgr = StrLoanLdgr.Replace(vbLf, "")
            ' With the root wrapper gone, every "/>" closes a Ledger/NewDataSet pair and every
            ' HeaderLdgr or DetailLdgr start opens one, so a row written as <HeaderLdgr SlNo="1"
            ' /> becomes <Ledger><NewDataSet><HeaderLdgr SlNo="1" /></NewDataSet></Ledger>.
            StrLoanLdgr = StrLoanLdgr.Replace("<NewDataSet>", "")
            StrLoanLdgr = StrLoanLdgr.Replace("</NewDataSet>", "")
            StrLoanLdgr = StrLoanLdgr.Replace("/>", "/></NewDataSet></Ledger>")
            StrLoanLdgr = StrLoanLdgr.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            StrLoanLdgr = StrLoanLdgr.Replace("<DetailLdgr", "<Ledger><NewDataSet><DetailLdgr")
            StrLoanLdgr = StrLoanLdgr.Replace(""">", """ />")
            Return StrLoanLdgr
        Catch
            Throw
        End Try
    End Function
    Public Function FnSetLdgrPost(ByVal DsLdgr As DataSet) As String
        Dim dsRResult As DataSet = New DataSet()
        ' Needs at least three tables: the first two are renamed and the third is removed, all on
        ' the caller's DataSet.
        DsLdgr.Tables(0).TableName = "HeaderLdgr"
        DsLdgr.Tables(1).TableName = "DetailLdgr"
        DsLdgr.Tables.Remove(DsLdgr.Tables(2))
        Dim DTR As DataRelation
        ' Nesting on SlNo makes the serializer write each detail row inside its header; the
        ' relation also adds constraints, so header SlNo values must be unique and detail SlNo
        ' values must match a header, or Add throws.
        DTR = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("SlNo"), DsLdgr.Tables(1).Columns("SlNo"))
        DTR.Nested = True

        Dim StrLoanLdgr As String = objTTDepr.FnXMLInAttrFrmt(DsLdgr)
        StrLoanLdgr = StrLoanLdgr.Replace(vbCrLf, "")
        StrLoanLdgr = StrLoanLdgr.Replace(vbCr, "")
        StrLoanLdgr = StrLoanLdgr.Replace(vbLf, "")
        StrLoanLdgr = StrLoanLdgr.Replace("<NewDataSet>", "")
        StrLoanLdgr = StrLoanLdgr.Replace("</NewDataSet>", "")
        ' A header without details is written self-closing, so it gets a closing tag appended;
        ' after that every header ends in "</HeaderLdgr>", and the next two replaces wrap each one
        ' alike.
        StrLoanLdgr = Regex.Replace(StrLoanLdgr, "(<HeaderLdgr[^>]*/>)", "$1</HeaderLdgr>")
        StrLoanLdgr = StrLoanLdgr.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
        StrLoanLdgr = StrLoanLdgr.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")

        ' Turns open header tags self-closing, so <HeaderLdgr SlNo="1"><DetailLdgr SlNo="1"
        ' /></HeaderLdgr> ends as <Ledger><NewDataSet><HeaderLdgr SlNo="1" /><DetailLdgr SlNo="1"
        ' /></NewDataSet></Ledger>.
        StrLoanLdgr = StrLoanLdgr.Replace(""">", """ />")

        Return StrLoanLdgr
    End Function

    Public Function FnSetFASPost(ByVal FASLdgr As DataSet) As String
        Dim dsTransaction As DataSet = New DataSet()
        FASLdgr.Tables(0).TableName = "HeaderLdgr"
        FASLdgr.Tables(1).TableName = "DetailLdgr"
        FASLdgr.Tables(2).TableName = "TransactionDetails"

        ' Works on a copy, so the caller keeps all its tables but not their old names;
        ' TransactionDetails and any later tables are what gets serialized.
        dsTransaction = FASLdgr.Copy()
        dsTransaction.Tables.Remove(FASLdgr.Tables(0).TableName)
        dsTransaction.Tables.Remove(FASLdgr.Tables(1).TableName)
        Dim strFASLdgr As String = objTTDepr.FnXMLInAttrFrmt(dsTransaction)
        strFASLdgr = strFASLdgr.Replace(vbCrLf, "")
        strFASLdgr = strFASLdgr.Replace(vbCr, "")
        strFASLdgr = strFASLdgr.Replace(vbLf, "")
        Return strFASLdgr
    End Function
    ''' <summary>
    ''' Sets one string column to the same value on every row of the named table, adding the column
    ''' when absent; ItemVal must not be Nothing once the table has rows.
    ''' </summary>
    Private Function FnAssignDS(ByRef DSet As DataSet, ByVal TableName As String, ByVal ItemName As String, ByVal ItemVal As String)
        Try
            Dim intRow As Integer
            If DSet.Tables(TableName).Columns.Contains(ItemName) = False Then
                DSet.Tables(TableName).Columns.Add(ItemName, Type.GetType("System.String"))
            End If
            For intRow = 0 To DSet.Tables(TableName).Rows.Count - 1
                DSet.Tables(TableName).Rows(intRow)(ItemName) = ItemVal.ToString
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
