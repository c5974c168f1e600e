Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
''' <summary>
''' StrRetValue is an instance field shared by both methods, so one instance should not serve calls
''' on different threads.
''' </summary>
Public Class DAL_SAMCommon

    Dim ObjTTdll As New StrManip
    Dim ObjDB As New DAComCon
    Dim ObjConfig As New CBS_Config
    Dim drSqlRead As SqlDataReader
    Dim RetHasRel As String

    Dim StrRetValue As String
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim lngRows, lngCols, lngLoop As Long
    ''' <summary>
    ''' To list out the Groups in User Group 
    ''' </summary>
    ''' <param name="UniqueId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FuncUserGroups(ByVal UniqueId As String, ByVal UserId As String) As String
        Try
            Dim ds As New DataSet
            Dim ColParam As New Collection
            ColParam.Add(UserId)
            ' UniqueId names the connection used to run SAM_sUserGroups.
            ds = ObjDB.FuncSPRtnDS(UniqueId, "SAM_sUserGroups", ColParam)
            StrRetValue = ObjTTdll.FnDSToXML(ds)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the same procedure as FuncUserGroups and returns the same XML. No return type is
    ''' declared, so callers receive Object.
    ''' </summary>
    Public Function DynamicGridMODSel(ByVal UniqueId As String)
        Try
            Dim ds As New DataSet
            ds = ObjDB.FuncSPRtnDS(UniqueId, "SAM_sUserGroups")
            StrRetValue = ObjTTdll.FnDSToXML(ds)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The marquee texts for the user (SAM_sUserMarquee), as XML.
    ''' </summary>
    Public Function FuncUserMarquee(ByVal UniqueID As String, ByVal UserId As String) As String
        Dim ColParam As New Collection
        ColParam.Add(UserId)
        Return ObjTTdll.FnDSToXML(ObjDB.FuncSPRtnDS(UniqueID, "SAM_sUserMarquee", ColParam))
    End Function
    ''' <summary>
    ''' The user's default group (SAM_sGetUsrDefaultGrp).
    ''' </summary>
    Public Function FuncgetUsrDefaultGrp(ByVal UniqueId As String, ByVal UserId As String) As String
        Dim ColParam As New Collection
        ColParam.Add(UserId)
        Return ObjDB.FuncSPRtnDS(UniqueId, "SAM_sGetUsrDefaultGrp", ColParam).Tables(0).Rows(0)(0)
    End Function
    ''' <summary>
    ''' Records the user's logout (SAM_sLogoutUser).
    ''' </summary>
    Public Sub FuncLogoutUser(ByVal UniqueId As String, ByVal UserId As String)
        Dim ColParam As New Collection
        ColParam.Add(UserId)
        ObjDB.FuncSPRtnDS(UniqueId, "SAM_sLogoutUser", ColParam)
    End Sub
    ''' <summary>
    ''' True when the branch BrID is on file (SAM_sIsValidBrId); the operating branch and the menu
    ''' name the screen that asks.
    ''' </summary>
    Public Function FnIsValidBrId(ByVal UniqueId As String, ByVal BrID As String, ByVal OprBrID As String, ByVal MnuID As String) As Boolean
        Dim ColParam As New Collection
        ColParam.Add(BrID)
        ColParam.Add(OprBrID)
        ColParam.Add(MnuID)
        Return ObjDB.FuncSPRtnDS(UniqueId, "SAM_sIsValidBrId", ColParam).Tables(0).Rows.Count > 0
    End Function
End Class
