Imports TTDataAccess.FRW.TTDataAccess
''' <summary>
''' this class is used for all the business rules used in cbs 
''' </summary>
''' <remarks></remarks>
Public Class clsDALBusnValidation
#Region "Declaration of variables"
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Each instance creates its own DAComCon and configuration objects.
    ''' </summary>
    Private objDB As New DAComCon
    Private objBnkSysConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim colParam As Collection
    Private colParamName As Collection
    Dim DSObj As DataSet
    ''' <summary>
    ''' StrRet and StrLclRet each hold three elements, indexes 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim inti As Integer

#End Region


End Class
