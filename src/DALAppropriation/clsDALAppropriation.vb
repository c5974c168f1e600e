Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Transactions
Namespace DALAppropriation
    ''' <summary>
    ''' Each instance creates its own DAComCon, CBS_Config and StrManip objects.
    ''' </summary>
    Public Class clsDALAppropriation
#Region "Declaration"
        Private ODamt As Double
        Private P_strType As String
        Private p_Result As Integer
        Private resamt As Double
        Dim dsobj As DataSet
        Private colparam As Collection
        Private colParamName As Collection
        Private i As Integer
        Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objdb As New DAComCon
#End Region

    End Class
End Namespace
