Imports TTDataAccess.FRW

Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports WELNONOFRW.FRW

Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage

Imports TTDataAccess.FRW.TTDataAccess

Imports WELNONO.SAM


Partial Public Class DAL_Address
    Private P_strType As String
    Private P_cnStr As String

    Private cnSQL As New SqlConnection
    Private cnOLE As OleDbConnection

    Dim StrRet(2) As String

    Dim objErr As ErrorHandler
    Dim objDB As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSobj As DataSet
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_WELNONO.clsWELNONO

    ''' <summary>
    ''' Runs SAM_sGetID without parameters and returns its DataSet unchanged. Clearing DSobj in
    ''' Finally does not affect the result, which the function name already holds.
    ''' </summary>
    Public Function FuncFetchID(ByVal strUnqID As String) As DataSet
        Try
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, "SAM_sGetID")
            FuncFetchID = DSobj
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The address types (list purpose tbltype): ADDDESC and ADDTYPE.
    ''' </summary>
    Public Function FuncFetchAddtype(ByVal CurrentHandle As String, ByVal tbltype As String) As DataSet
        Return ObjTHEMEPROCBS.FnRtnListItem(CurrentHandle, tbltype, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Builds one keyed Collection per address-type row, with items under "ADDDESC" and "ADDTYPE".
    ''' The array has one slot more than there are rows: for 3 rows, indices 0 to 2 hold the rows
    ''' and index 3 an empty Collection. With no rows it is a single empty Collection, but a result
    ''' with no table throws.
    ''' </summary>
    Public Function FuncListAddtype(ByVal strUnqID As String, ByVal tbltype As String) As Collection()
        Try

            Dim i As Integer
            Dim colparam As Collection()
            Dim ds As DataSet = New DataSet
            ds = FuncFetchAddtype(strUnqID, tbltype)
            ReDim colparam(ds.Tables(0).Rows.Count)
            colparam(ds.Tables(0).Rows.Count) = New Collection

            For i = 0 To ds.Tables(0).Rows.Count - 1
                colparam(i) = New Collection
                colparam(i).Add(ds.Tables(0).Rows(i).Item("ADDDESC"), "ADDDESC")
                colparam(i).Add(ds.Tables(0).Rows(i).Item("ADDTYPE"), "ADDTYPE")

            Next

            FuncListAddtype = colparam
        Catch ex As Exception
            Throw
        End Try
    End Function



End Class
