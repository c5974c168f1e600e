' Defines the schemas of two ledger tables inside a DataSet the caller supplies: one function adds
' a "DetailLdgr" table and the other adds a "HeaderLdgr" table, each with named, typed columns and
' no rows. Both work on the same DataSet passed by reference, so a caller can build both tables
' into one DataSet. Each table name can be added only once per DataSet. Any error is rethrown
' unchanged. The header function also renames the DataSet.
Imports System.Data.SqlClient
Imports System.Math
Imports System.DirectoryServices
Imports System.Web

Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' The DataSet must not already hold a "DetailLdgr" table, because DataTableCollection.Add
    ''' throws DuplicateNameException for a repeated name.
    ''' </summary>
    Private Function FnInitDetlDS_ABB(ByRef DsVw As DataSet)
        Try
            DsVw.Tables.Add("DetailLdgr")
            ' Most columns, including Amount and every date column, are typed String, so stored
            ' values are not checked as numbers or dates and must be converted before arithmetic
            ' or comparison; only TokenNo, InsGrpSlNo, MnLdgrInsGrpID and MnLdgrInsGrpSlNo are
            ' Int32.
            With DsVw.Tables("DetailLdgr").Columns
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String"))
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("SetlmntOptnName", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("TxnBrID", Type.GetType("System.String"))
                .Add("TxnPrdID", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("CBOChequeType", Type.GetType("System.String"))
                .Add("TXTMICRNO", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavourof", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Realised", Type.GetType("System.String"))
                .Add("RealisedDt", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                .Add("Ldgr", Type.GetType("System.String"))
            End With
        Catch
            ' A bare Throw keeps the original stack trace; if a column add fails, the table
            ' already added stays in DsVw.
            Throw
        End Try
        ' The function declares no return type, so it returns Object; Nothing carries no status,
        ' and success shows only by the absence of an exception.
        Return Nothing
    End Function
    ''' <summary>
    ''' Needs a DataSet without a "HeaderLdgr" table, for the same duplicate-name reason as the
    ''' detail table.
    ''' </summary>
    Private Function FnInitHdrDS_ABB(ByRef DsVw As DataSet)
        Try
            DsVw.Tables.Add("HeaderLdgr")
            ' TxnID, FASTxnID, GrdRecStatus, MnLdgrInsGrpID, MnLdgrInsGrpSlNo and Ldgr use the
            ' same names and types as in the detail table; here only InsGrpID and the two MnLdgr
            ' columns are Int32.
            With DsVw.Tables("HeaderLdgr").Columns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("DDCID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.Int32"))
                .Add("JVNo", Type.GetType("System.String"))
                .Add("OprType", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
                .Add("CyFK", Type.GetType("System.String"))
                .Add("LstApprvdBy", Type.GetType("System.String"))
                .Add("LstApprvdDt", Type.GetType("System.String"))
                .Add("Approve", Type.GetType("System.String"))
                .Add("Reject", Type.GetType("System.String"))
                .Add("SendToEdit", Type.GetType("System.String"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                .Add("FrmIDH", Type.GetType("System.String"))
                .Add("Ldgr", Type.GetType("System.String"))
                .Add("RVersion", Type.GetType("System.String"))
            End With
            ' Overwrites any name the caller gave the DataSet; this name becomes the root element
            ' when the DataSet is written as XML.
            DsVw.DataSetName = "NewDataSet"
        Catch
            Throw
        End Try
        ' As in the detail function, Nothing is always returned on success.
        Return Nothing
    End Function

End Class
