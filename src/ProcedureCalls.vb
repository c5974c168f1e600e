''' <summary>
''' The procedure calls that several classes share: the ledger postings, standing instructions and
''' pay-outs, the image data layers and the look-up services. Each runs on the connection of the id
''' it is given.
''' </summary>
Friend Module ProcedureCalls
    ''' <summary>
    ''' Runs the procedure with the values in order and returns its result sets; with no id
    ''' (Nothing) it runs on a connection of its own.
    ''' </summary>
    Function FnRtnDS(ByVal strUniqueID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As DataSet
        Dim colParam As New Collection
        For Each objParam As Object In objParams
            colParam.Add(objParam)
        Next
        Return New DAComCon().FuncSPRtnDS(strUniqueID, strSPName, colParam)
    End Function

    ''' <summary>
    ''' Runs the procedure with the values on the connection of strUnqID: "-1" when it gives a row,
    ''' else "0", and its XML.
    ''' </summary>
    Function FnRun(ByVal strUnqID As String, ByVal strSPName As String, ByVal ParamArray Values() As Object) As String()
        Dim ds As DataSet = FnRtnDS(strUnqID, strSPName, Values)
        Return New String() {If(ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0, "-1", "0"), New WELNONOFRW.FRW.TTDeveloper.StrManip().FnDSToXML(ds), Nothing}
    End Function

    ''' <summary>
    ''' Runs the look-up procedure strSPName with the values in order, on a connection of its own
    ''' when strUniqueID is Nothing: "-1" and the XML of its rows, or "0" when it finds none.
    ''' </summary>
    Function FnLookUp(ByVal strUniqueID As String, ByVal strSPName As String, ByVal ParamArray objValues() As Object) As String()
        Dim arrResult(2) As String
        Dim ds As DataSet = FnRtnDS(strUniqueID, strSPName, objValues)
        arrResult(0) = "0"
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            arrResult(0) = "-1"
            arrResult(1) = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnDSToXML(ds)
        End If
        Return arrResult
    End Function

    ''' <summary>
    ''' The first column of the first row a procedure returns, or "" when it returns none.
    ''' </summary>
    Function FnRtnValue(ByVal strUniqueID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As String
        Dim ds As DataSet = FnRtnDS(strUniqueID, strSPName, objParams)
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return ""
        Return CStr(ds.Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' The type of an operation (SAM_sSelOprtnType), such as DEP or WDL.
    ''' </summary>
    Function FnSelOprtnType(ByVal StrUnqID As String, ByVal strOprID As String) As String
        Return FnSAM_sSelOprtnType(StrUnqID, strOprID)(1)
    End Function

    ''' <summary>
    ''' The type of an operation (SAM_sSelOprtnType): "-1" and the type.
    ''' </summary>
    Function FnSAM_sSelOprtnType(ByVal strUnqID As String, ByVal strOprID As String) As String()
        Return New String() {"-1", CStr(FnRtnDS(strUnqID, "SAM_sSelOprtnType", strOprID).Tables(0).Rows(0)(0))}
    End Function

    ''' <summary>
    ''' The type of an operation (SAM_sSelOprtnType), or "" when there is none.
    ''' </summary>
    Function Fn_SAM_sSelOprtnType(ByVal strUniqueID As String, ByVal strOprID As String) As String
        Return FnRtnValue(strUniqueID, "SAM_sSelOprtnType", strOprID)
    End Function

    ''' <summary>
    ''' The general-ledger heads that an operation posts to (SAM_sGetGLHeadDetl): "-1" and the
    ''' XML of their rows (GLHeadName, OptnType, OptnTypeID, GLHeadID, GLHeadIdCD, VchType).
    ''' </summary>
    Function FnGetGLHeadDetl(ByVal strUniqueID As String, ByVal strOprID As String, ByVal StrSetlmntID As String, ByVal strPrdID As String) As String()
        Return New String() {"-1", FnRtnDS(strUniqueID, "SAM_sGetGLHeadDetl", strOprID, StrSetlmntID, strPrdID).GetXml()}
    End Function

    ''' <summary>
    ''' The heads of an operation with their general-ledger heads (OptnTypeID, GLHeadID,
    ''' GLHeadIdCD), the same for any option (SAM_sSelOprsOptions).
    ''' </summary>
    Function Fn_SAM_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String) As DataSet
        Return FnRtnDS(strUniqueID, "SAM_sSelOprsOptions", strOprID, "")
    End Function

    ''' <summary>
    ''' The ledger (DEP, LON, ...) an operation posts to (SAM_sSelPayOutCrLdgr).
    ''' </summary>
    Function Fn_SAM_sSelPayOutCrLdgr(ByVal strUniqueID As String, ByVal strOprID As String) As String
        Return FnRtnValue(strUniqueID, "SAM_sSelPayOutCrLdgr", strOprID)
    End Function

    ''' <summary>
    ''' The name of a settlement option (SAM_sSelPayOutOppSetlmnt).
    ''' </summary>
    Function Fn_SAM_sSelPayOutOppSetlmnt(ByVal strUniqueID As String, ByVal strSetlmntID As String) As Object
        Return FnRtnValue(strUniqueID, "SAM_sSelPayOutOppSetlmnt", strSetlmntID)
    End Function
End Module
