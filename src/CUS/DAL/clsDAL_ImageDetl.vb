' Holds a set of instance fields: a DAComCon data-access object, StrManip and clsXMLMessage
' objects, parameter collections and datasets. Each instance of the class gets its own copies, and
' the class defines no methods.
Namespace CUS.DAL
Public Class clsDAL_ImageDetl
    '*********************************/
    'COMMON
    'VARIABLE DECLARATION
    '*********************************/
    Dim colParam, colparamname As Collection
    Dim DSObj As DataSet
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim colnEntVar() As Collection
    Dim strerrmsg As String
    Dim ds As New DataSet

End Class
End Namespace
