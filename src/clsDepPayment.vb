Imports System
Imports System.String
Imports System.DateTime
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.CBS_Config

''' <summary>
''' Working state for deposit payment. Each instance creates its own string, config and data access
''' helpers.
''' </summary>
Public Class clsDepPayment

    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjTHEMEPROCBS As New clsWELNONO
    Dim objBConfg As New CBS_Config
    Dim ObjTxn As New DAComCon

    Dim strUniqueID As String

End Class
