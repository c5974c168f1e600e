' Builds single-line, attribute-format XML posting messages from ledger datasets. FnSetLdgrPost
' names the first two tables HeaderLdgr and DetailLdgr, drops the third, and stamps every row with
' GrdRecStatus "I" and Ldgr "DEP" through FnAssignDS. It then nests details under headers by SlNo
' and rewrites the XML text into Ledger blocks. FnSetFASPost serialises only the third table,
' renamed TransactionDetails.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Public Class IRC_IntRoutine
#Region "Declaration Part"
    '-----Error Level Flag Value--
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim strUnqID, StrErrMsg As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim colParam, colParamName As Collection
    Dim strLang As String = "en-US"
    Dim dsOM As DataSet = New DataSet
    Dim objTxn As New DAComCon
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objTTDepr As New StrManip
#End Region

    ''' <summary>
    ''' Changes the caller's dataset in place, so a second call on the same dataset fails, because
    ''' the third table is gone and the added columns already exist.
    ''' </summary>
    Public Function FnSetLdgrPost(ByVal DsLdgr As DataSet) As String
        Dim RowLdgr As DataRelation = Nothing
        Dim DSLdgrCopy As New DataSet
        Dim strXMLMsg As String

        DsLdgr.Tables(0).TableName = "HeaderLdgr"
        DsLdgr.Tables(1).TableName = "DetailLdgr"
        DsLdgr.Tables.Remove(DsLdgr.Tables(2))  ''''''remove trnxdetails since no trnxnotes
        FnAssignDS(DsLdgr, DsLdgr.Tables(0).TableName, "GrdRecStatus", "I")
        FnAssignDS(DsLdgr, DsLdgr.Tables(0).TableName, "Ldgr", "DEP")
        FnAssignDS(DsLdgr, DsLdgr.Tables(1).TableName, "GrdRecStatus", "I")
        FnAssignDS(DsLdgr, DsLdgr.Tables(1).TableName, "Ldgr", "DEP")
        ' Nested makes each DetailLdgr row be written inside the HeaderLdgr row with the same
        ' SlNo, and adding the relation requires header SlNo values to be unique.
        RowLdgr = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("SlNo"), DsLdgr.Tables(1).Columns("SlNo"))
        RowLdgr.Nested = True
        strXMLMsg = objTTDepr.FnXMLInAttrFrmt(DsLdgr)

        ' vbCrLf is removed first, and the next two calls then catch any lone carriage return or
        ' line feed.
        strXMLMsg = strXMLMsg.Replace(vbCrLf, "")
        strXMLMsg = strXMLMsg.Replace(Chr(13), "")
        strXMLMsg = strXMLMsg.Replace(Chr(10), "")
        strXMLMsg = strXMLMsg.Replace("<NewDataSet>", "")
        strXMLMsg = strXMLMsg.Replace("</NewDataSet>", "")
        ' For example, <NewDataSet><HeaderLdgr a="1"><DetailLdgr/></HeaderLdgr></NewDataSet>
        ' becomes <Ledger><NewDataSet><HeaderLdgr a="1" /><DetailLdgr/></NewDataSet></Ledger>,
        ' because the last step self-closes every tag that ends in a quote.
        strXMLMsg = strXMLMsg.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
        strXMLMsg = strXMLMsg.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
        strXMLMsg = strXMLMsg.Replace(Chr(34) & ">", Chr(34) & " />")

        Return strXMLMsg
    End Function
    Public Function FnSetFASPost(ByVal FASLdgr As DataSet) As String
        Dim DsTmp As DataSet = New DataSet
        Dim StrXMLMsg As String

        'Change the Table name
        FASLdgr.Tables(0).TableName = "HeaderLdgr"
        FASLdgr.Tables(1).TableName = "DetailLdgr"
        FASLdgr.Tables(2).TableName = "TransactionDetails"
        'Remove Table Ldgr From Dataset
        DsTmp = FASLdgr.Copy
        ' Only the copy loses the two ledger tables, while the caller's dataset keeps all three
        ' tables under their new names.
        DsTmp.Tables.Remove(FASLdgr.Tables(0).TableName)
        DsTmp.Tables.Remove(FASLdgr.Tables(1).TableName)
        StrXMLMsg = objTTDepr.FnXMLInAttrFrmt(DsTmp)
        StrXMLMsg = StrXMLMsg.Replace(vbCrLf, "")
        StrXMLMsg = StrXMLMsg.Replace(Chr(13), "")
        StrXMLMsg = StrXMLMsg.Replace(Chr(10), "")
        Return StrXMLMsg
    End Function

    ''' <summary>
    ''' Adds a string column to the named table and writes ItemVal into every row. An empty table
    ''' just gets the column, and an existing column name makes Columns.Add throw.
    ''' </summary>
    Private Function FnAssignDS(ByRef DSet As DataSet, ByVal TableName As String, ByVal ItemName As String, ByVal ItemVal As String)
        Try
            '''''''Add Columns to the DS 
            DSet.Tables(TableName).Columns.Add(ItemName, System.Type.GetType("System.String"))
            Dim i As Integer
            For i = 0 To DSet.Tables(TableName).Rows.Count - 1
                DSet.Tables(TableName).Rows(i)(ItemName) = ItemVal.ToString()
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
