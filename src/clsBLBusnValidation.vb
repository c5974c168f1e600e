Imports System
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration.ConfigurationManager
Imports System.Web.UI
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports System.Web


''' <summary>
''' Each lookup here wraps one data-layer call and maps an empty result to "0". Callers therefore
''' test for "0", never for an empty string.
''' </summary>
Public Class clsBLBusnValidation
    'Creates a new instace to the Active Class(DALBusnValidation)
    Dim objDALBsnVal As New clsDALBusnValidation
    ''' <summary>
    ''' This field is shared by every lookup on this instance, so it holds the last result until the
    ''' next call overwrites it.
    ''' </summary>
    Dim strRtnValue As String
    'To Fetch  Head ID of the Product According to The Product ID,,If Not availbale then Fetch number 0
    Public Function Fn_sSelPrdHeadID(ByVal strUniqueID As String, ByVal strPrdID As String)
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sSelPrdHeadID(strUniqueID, strPrdID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace. The Try block adds no handling of its
            ' own.
            Throw
        End Try
    End Function

    'To Fetch The Branch Name According to the Branch ID If Branch ID available ,Otherwise it fetch number Zero.
    Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_SAM_sSelBrName(strUniqueID, strBrID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    '@Sam_sSelProductName
    Public Function Fn_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
        Try
            strRtnValue = objDALBsnVal.Fn_SAM_sSelProductName(strUniqueID, strPrdID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    'To Fetch Cashier Name  According to Cashier Id, If it is available then Name is fetched, otherwise it fetch number Zero.
    Public Function Fn_sCSHSelCashierName(ByVal strUniqueID As String, ByVal strCashierID As String) As String
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sCSHSelCashierName(strUniqueID, strCashierID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    'To Fetch Customer Name according to the Loan Account Number if available ,otherwise it return 0
    Public Function Fn_LON_sSelCustName(ByVal strUniqueID As String, ByVal strLnNo As String) As String
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_LON_sSelCustName(strUniqueID, strLnNo)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    'To Fetch Customer Name according to the Customer Id if available ,otherwise, It return number zero.
    Public Function Fn_sSelCustName(ByVal strUniqueID As String, ByVal strCustID As String) As String
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_sSelCustName(strUniqueID, strCustID)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try


    End Function




    ''' <summary>
    ''' To Check Account Number available according the Branch ID,Product ID and Account Number,If its available then return the account number , Otherwise,it returns number 0.
    ''' </summary>
    ''' <param name="strUniqueID">Unique ID</param>
    ''' <param name="strBrID">Branch ID</param>
    ''' <param name="strPrdID">Product ID</param>
    ''' <param name="strAcNo">Account Number</param>
    ''' <returns></returns>
    Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcNo As String) As String
        Try
            'Calls THe Respective Function in the Active Class(DALBusnValidation)
            strRtnValue = objDALBsnVal.Fn_SAM_sSelAcctID(strUniqueID, strBrID, strPrdID, strAcNo)
            If strRtnValue <> "" Then
                Return strRtnValue
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
