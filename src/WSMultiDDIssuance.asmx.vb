Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Xml.XPath
Imports System.Xml.Serialization

<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/WSMultiDDIssuance")> _
Public Class WSMultiDDIssuance
    Inherits System.Web.Services.WebService
    Private objDalCmnCls As New clsUIFunctions
#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    <WebMethod()> Public Function FnGetCurVal(ByVal BrID As String, ByVal OperationID As String, ByVal AccountID As String) As String
        Dim strVI(2) As String


        Try
            strVI(0) = objDalCmnCls.FnGetCurValue(BrID, OperationID, AccountID)
            If strVI(0) <> "0" Then
                FnGetCurVal = strVI(0).ToString
            End If

        Catch exp As Exception
            Throw

        End Try
    End Function
    <WebMethod()> Public Function FnSetNextVal(ByVal BrID As String, ByVal OperationID As String, ByVal curValue As String) As String
        Dim strVI(2) As String


        Try
            strVI(0) = objDalCmnCls.FnSetNextValue(BrID, OperationID, curValue)
            If strVI(0) <> "0" Then
                FnSetNextVal = strVI(0).ToString
            End If
        Catch exp As Exception
            Throw
        End Try
    End Function

End Class
