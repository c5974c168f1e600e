Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONOFRW.FRW.TTSeqCreator
    ''' <summary>
    ''' Number series per purpose and branch. GetNextValue proposes the next number; SetNextValue
    ''' takes a number, or the next free one when it is already taken. Both answer with the XML of
    ''' one row.
    ''' </summary>
    Public Class DAComCon_SeqCreator
        Dim objDB As New DAComCon

        ''' <summary>
        ''' Value, ClientVal (the number as shown, with the series' prefix and suffix) and ErrMsg
        ''' (FRW_sSeqGetNext). The branch is strBranchID when given, else strBrID.
        ''' </summary>
        Public Function GetNextValue(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBrID As String, Optional ByVal strSufix As String = "", Optional ByVal strBranchID As String = "") As String
            Dim colParam As New Collection
            colParam.Add(strPurpose)
            colParam.Add(If(strBranchID <> "", strBranchID, strBrID))
            Return objDB.FuncSPRtnDS(UniqueId, "FRW_sSeqGetNext", colParam).GetXml()
        End Function

        ''' <summary>
        ''' Value and Changed ("1" when strTranID was taken and Value is the next free number)
        ''' (FRW_sSeqSetNext). The branch is strBranchID when given, else strBrID.
        ''' </summary>
        Public Function SetNextValue(ByVal UniqueId As String, ByVal strTranID As String, ByVal strPurpose As String, ByVal strBrID As String, ByVal strBranchID As String) As String
            Dim colParam As New Collection
            colParam.Add(strTranID)
            colParam.Add(strPurpose)
            colParam.Add(If(strBranchID <> "", strBranchID, strBrID))
            Return objDB.FuncSPRtnDS(UniqueId, "FRW_sSeqSetNext", colParam).GetXml()
        End Function

        ''' <summary>
        ''' The XML of the series of a purpose at a branch (FRW_sSeqGetCurrent): one row with its
        ''' last number taken (Value), or no row when the series has not been set up.
        ''' </summary>
        Public Function GetCurrentValue(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String) As String
            Dim colParam As New Collection
            colParam.Add(strPurpose)
            colParam.Add(strBranchID)
            Return objDB.FuncSPRtnDS(UniqueId, "FRW_sSeqGetCurrent", colParam).GetXml()
        End Function

        ''' <summary>
        ''' Sets up the series of a purpose at a branch (FRW_sSeqInit) to start at lngStart, with
        ''' its prefix and suffix; the branch is strBranchID when given, else strBrID. Returns the
        ''' number of series set up: 0 when it already existed.
        ''' </summary>
        Public Function InitializeSeqProperties(ByVal UniqueId As String, ByVal strPurpose As Object, ByVal lngStart As Integer, ByVal lngStep As Object, ByVal lngMax As Object, ByVal strPrefix As String, ByVal strSufix As String, ByVal strFormat As String, ByVal strBrID As String, ByVal strBranchID As Object, Optional ByVal intReset As Integer = 0, Optional ByVal intCycle As Integer = 0) As Integer
            Dim colParam As New Collection
            colParam.Add(CStr(strPurpose))
            colParam.Add(If(CStr(strBranchID) <> "" AndAlso CStr(strBranchID) <> "0", CStr(strBranchID), strBrID))
            colParam.Add(lngStart - 1)
            colParam.Add(strPrefix)
            colParam.Add(strSufix)
            Return CInt(objDB.FuncSPRtnDS(UniqueId, "FRW_sSeqInit", colParam).Tables(0).Rows(0)(0))
        End Function
    End Class

    ''' <summary>
    ''' The number series' data layer, held by data classes that take their numbers through
    ''' DAComCon_SeqCreator.
    ''' </summary>
    Public Class clsDAL_SeqCreator
    End Class
End Namespace
