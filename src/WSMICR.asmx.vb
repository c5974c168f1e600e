Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTCollection
Imports WELNONOFRW.FRW.FRMWORK
Imports WELNONO.DAL_WELNONO.clsWELNONO

<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/WSMICR/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class WSMICR
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' These helpers are created for each service instance, and every web method below hands its
    ''' work to one of them.
    ''' </summary>
    Dim objCmnCls As New clsUIFunctions
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    Dim objTdll As New StrManip

    <WebMethod()> _
    Public Function FnBranchBankFetchFromDB(ByVal MICRNO As String) As String
        Dim rsSubPrd(2) As String
        Try
            rsSubPrd(0) = objCmnCls.fngetbranchbank(MICRNO)
            ' A result of "0" is turned into Nothing, so the caller gets a null string rather than
            ' the literal 0; any other value is returned unchanged.
            If rsSubPrd(0) = "0" Then
                Return (Nothing)
            Else

                Return (rsSubPrd(0).ToString())
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    <WebMethod()> _
    Public Function FnCallServicedlettxn(ByVal BrId As String, ByVal busnsdate As String, ByVal txnid As String) As String
        Dim rsSubPrd(2) As String
        Try
            rsSubPrd(0) = objCmnCls.FnCallServicedlettxn_fn(BrId, busnsdate, txnid)
            ' Same rule as FnBranchBankFetchFromDB: "0" becomes Nothing and anything else is
            ' returned.
            If rsSubPrd(0) = "0" Then
                Return (Nothing)
            Else

                Return (rsSubPrd(0).ToString())
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    <WebMethod()> _
    Public Function FngetChequTypFromDB() As String
        Dim rsSubPrd(2) As String
        Try
            ' The call replaces the local array; element 0 is checked against "0" as a status, and
            ' only element 1 is returned as the result.
            rsSubPrd = objCmnCls.FngetChequTypFromDB()
            If rsSubPrd(0) = "0" Then
                Return (Nothing)
            Else

                Return (rsSubPrd(1).ToString())
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' EnableSession is needed because the method reads Session.SessionID, which is passed along
    ''' with SPNamePrms; only the first element of the returned array goes back to the caller.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FNAjaxFill(ByVal SPNamePrms As String) As String
        Dim dsAjax As DataSet
        Dim rs(2) As String
        rs = objBnkSys.FnRtnXMLForTTSel(Session.SessionID.ToString, SPNamePrms)
        Return (rs(0))
    End Function

End Class
