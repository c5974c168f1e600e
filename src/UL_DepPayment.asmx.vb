Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data

<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/UL_DepPayment")> Public Class UL_DepPayment
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Shared by every web method here. Each DAL call on it returns a string array: element 0 holds
    ''' a status code and element 1 holds the XML result that the methods parse into a DataSet.
    ''' </summary>
    Dim objClsDepPayment As New clsDepPayment()
    ''' <summary>
    ''' Helper used for two jobs: turning the DAL's XML into a DataSet with FnXMLToDS, and looking
    ''' up localized message text with FNReadResource for the error replies.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Read once, when the instance's fields are initialized. Every FNReadResource call in this
    ''' instance then uses the browser language that was in the session at that moment, not a value
    ''' re-read per call.
    ''' </summary>
    Dim strlang As String = CStr(Session("evUsrBrwLang"))


#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Designer-standard constructor. Field initializers such as strlang run before
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    'Disposes the Web service.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is released only on an explicit dispose, not during
        ' finalization. The base class is disposed in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    ''' <summary>
    ''' Web Service Function for OperationId
    ''' </summary>
    ''' <param name="OprId"></param>
    ''' <returns>found status with a value or without a value</returns>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSOperationId(ByVal OprId As String) As String
        ' The same reply shape recurs in the lookup methods: a single row gives status 'Suc' with
        ' one value, several rows give a localized error, and a status of "0" gives a "not found"
        ' style error with the requested id appended.
        Try
            ' The three-slot allocation is replaced by whatever array the DAL returns, so its size
            ' sets no rule here.
            Dim strArrDALOprtnry(2) As String
            Dim intCount As Integer
            strArrDALOprtnry = objClsDepPayment.FnDALOperationId(OprId)
            ' Only the exact string "0" is treated as failure. Any other status, including "-1" or
            ' "1", goes on to parse element 1 as XML.
            If strArrDALOprtnry(0) <> "0" Then
                ' The row count decides the reply. The XML is parsed again on the success path
                ' below, so each successful lookup parses it twice.
                intCount = objTdll.FnXMLToDS(strArrDALOprtnry(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    ' Returns the first column of the only row, unescaped, inside a Data element.
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrDALOprtnry(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The error text is the resource message followed by a colon and the caller's
                ' OprId. For example, OprId "X1" yields the message, then ":X1".
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & OprId & "</Data>"
            End If
        Catch err As Exception
            ' Bare Throw rethrows with the original stack trace, so any DAL or parsing failure
            ' reaches the caller as a SOAP fault rather than a Data reply.
            Throw
        End Try
        ' Reached when the status is not "0" but the result has zero rows, since neither count
        ' branch matches; the caller then receives Nothing.
        Return (Nothing)
    End Function
    ''' <summary>
    ''' web service function for prdid metch
    ''' </summary>
    ''' <param name="PrdID"></param>
    ''' <returns>found status with a value or without a value</returns>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSPrdID(ByVal PrdID As String) As String
        Try
            Dim strArrDALPrid(2) As String
            Dim intCount As Integer
            strArrDALPrid = objClsDepPayment.FnDALPrid(PrdID)
            If strArrDALPrid(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrDALPrid(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    ' Reads the PrdDesc column by name, so the DAL result must contain that column
                    ' or the lookup throws.
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrDALPrid(1), "").Tables(0).Rows(0).Item("PrdDesc")) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The error reply echoes the product id the caller sent, after the colon.
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & PrdID & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' web service functin for brid metch
    ''' </summary>
    ''' <param name="BrID"></param>
    ''' <returns>found status with a value or without a value</returns>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSBrID(ByVal BrID As String) As String
        Try
            Dim strArDALBrid(2) As String
            Dim intCount As Integer
            strArDALBrid = objClsDepPayment.FnDALBrid(BrID)
            If strArDALBrid(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArDALBrid(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    ' The branch name comes from the BrName column of the single matching row.
                    Return "<Data status='Suc'>" + objTdll.FnXMLToDS(strArDALBrid(1), "").Tables(0).Rows(0).Item("BrName") + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & BrID & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function


    ''' <summary>
    ''' Takes branch, product and account together. Unlike the single-id lookups, the zero-row case
    ''' returns element 1 unchanged instead of Nothing.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSAcctID(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Try
            Dim strArrWSAccountID(2) As String
            Dim intCount As Integer
            strArrWSAccountID = objClsDepPayment.FnDALAcctid(BrId, PrdID, AcctId)
            If strArrWSAccountID(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    ' With no rows, the caller gets the raw XML string from the DAL, not a Data
                    ' element. Clients must therefore handle both shapes.
                    Return strArrWSAccountID(1)
                End If
            Else
                ' The not-found message echoes only AcctId, not the branch or product.
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & AcctId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' function for Loan aCct ID
    ''' </summary>
    ''' <param name="BrId"></param>
    ''' <param name="PrdID"></param>
    ''' <param name="AcctId"></param>
    ''' <returns>found status with a value or without a value</returns>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSLoanAcctID(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        ' Makes the same FnDALAcctid call and applies the same reply rules as FnWSAcctID, so a
        ' change to one does not carry over to the other.
        Try
            Dim strArrWSAccountID(2) As String
            Dim intCount As Integer
            strArrWSAccountID = objClsDepPayment.FnDALAcctid(BrId, PrdID, AcctId)
            If strArrWSAccountID(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    Return strArrWSAccountID(1)
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & AcctId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' function for Loan aCct ID with due date
    ''' </summary>
    ''' <param name="BrId"></param>
    ''' <param name="PrdID"></param>
    ''' <param name="AcctId"></param>
    ''' <returns>found status with a value or without a value</returns>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSLoanAcctID_DueDt(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Try
            Dim strArrWSAccountID(2) As String
            Dim intCount As Integer
            ' Uses the due-date variant of the account query, whose status codes differ from the
            ' other lookups.
            strArrWSAccountID = objClsDepPayment.FnDALAcctid_DueDt(BrId, PrdID, AcctId)
            ' Here only "-1" counts as a result to parse. This is stricter than the "not 0" test
            ' used elsewhere.
            If strArrWSAccountID(0) = "-1" Then
                intCount = objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    Return strArrWSAccountID(1)
                End If
            ElseIf strArrWSAccountID(0) = "1" Then
                ' Status "1" yields the literal text 1 inside an Error element, so a client can
                ' tell this case apart from the localized messages.
                Return "<Data status='Error'>1</Data>"

            Else
                ' Every other status, "0" included, uses the V007 resource key rather than V017
                ' and appends AcctId.
                Return "<Data status='Error'>" & objTdll.FNReadResource("V007", strlang, "MSG") & ":" & AcctId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Same call to FnDALAcctid and same reply rules as FnWSAcctID.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSCusInfoAcctID(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Try
            Dim strArrWSAccountID(2) As String
            Dim intCount As Integer
            strArrWSAccountID = objClsDepPayment.FnDALAcctid(BrId, PrdID, AcctId)
            If strArrWSAccountID(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    Return strArrWSAccountID(1)
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & AcctId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Same call to FnDALAcctid and same reply rules as FnWSAcctID.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSIntAcctID(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Try
            Dim strArrWSAccountID(2) As String
            Dim intCount As Integer
            strArrWSAccountID = objClsDepPayment.FnDALAcctid(BrId, PrdID, AcctId)
            If strArrWSAccountID(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSAccountID(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    Return strArrWSAccountID(1)
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & AcctId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' The DAL receives menu, branch and operation id in this order. The reply rules match
    ''' FnWSOperationId, including Nothing when there are zero rows.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSDepCollectionOperationId(ByVal MnuId As String, ByVal BrId As String, ByVal OprId As String) As String
        Try
            Dim strArrDALOprtnry(2) As String
            Dim intCount As Integer
            ' Argument order is MnuId, BrId, OprId, which differs from the web method's own
            ' parameter order only in name, not position.
            strArrDALOprtnry = objClsDepPayment.FnDALCollecOperationId(MnuId, BrId, OprId)
            If strArrDALOprtnry(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrDALOprtnry(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then

                    ' Returns the first column of the single row, like FnWSOperationId.
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrDALOprtnry(1), "").Tables(0).Rows(0).Item(0)) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & OprId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Passes Param, BrId, MnuId to FnDALCollectionBrid in the same order they arrive. On success
    ''' it reads BrName, as FnWSBrID does.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSCollectionBrID(ByVal Param As String, ByVal BrId As String, ByVal MnuId As String) As String
        Try
            Dim strArDALBrid(2) As String
            Dim intCount As Integer
            strArDALBrid = objClsDepPayment.FnDALCollectionBrid(Param, BrId, MnuId)
            If strArDALBrid(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArDALBrid(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    Return "<Data status='Suc'>" + objTdll.FnXMLToDS(strArDALBrid(1), "").Tables(0).Rows(0).Item("BrName") + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The error reply echoes BrId, not Param or MnuId.
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & BrId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Has no As clause, so the declared return type is Object. The values actually returned are
    ''' still the same Data strings or Nothing.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSBusinessSettlementOption(ByVal OprId As String, ByVal ScrId As String, ByVal BrId As String)
        Try
            Dim strArrWSBusinessSettlementOption(2) As String
            Dim intCount As Integer
            strArrWSBusinessSettlementOption = objClsDepPayment.FnBusinessSettlementOption(OprId, ScrId, BrId)
            If strArrWSBusinessSettlementOption(0) <> "0" Then
                intCount = objTdll.FnXMLToDS(strArrWSBusinessSettlementOption(1), "").Tables(0).Rows.Count
                If (intCount = 1) Then
                    ' Takes the settlement name from the SetlmntName column of the single matching
                    ' row.
                    Return "<Data status='Suc'>" + (objTdll.FnXMLToDS(strArrWSBusinessSettlementOption(1), "").Tables(0).Rows(0).Item("SetlmntName")) + "</Data>"
                ElseIf (intCount > 1) Then
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The not-found reply echoes OprId even though ScrId and BrId were also part of
                ' the query.
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & OprId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        Return (Nothing)
    End Function

    ''' <summary>
    ''' Unlike the other lookups, this one returns two values from one row as separate child
    ''' elements of Data.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function FnWSOprtnwthPrdid(ByVal OprId As String) As String
        Try
            Dim strArrDOprtnwthPrdid(2) As String
            Dim DsInputXml As DataSet
            Dim intCount As Integer
            Dim strDescription As String
            Dim strProductid As String

            strArrDOprtnwthPrdid = objClsDepPayment.FnDALOprtnwthPrdid(OprId)
            If strArrDOprtnwthPrdid(0) <> "0" Then
                ' Parsed once and kept in DsInputXml, so the count check and both column reads
                ' share one DataSet.
                DsInputXml = objTdll.FnXMLToDS(strArrDOprtnwthPrdid(1), "")
                intCount = DsInputXml.Tables(0).Rows.Count
                If (intCount = 1) Then
                    ' OprtnName and PrdID are read by column name; either column missing from the
                    ' DAL XML raises an exception that the Catch rethrows.
                    strDescription = DsInputXml.Tables(0).Rows(0).Item("OprtnName")
                    strProductid = DsInputXml.Tables(0).Rows(0).Item("PrdID")
                    ' SecurityElement.Escape replaces &, <, >, quotes and apostrophes with
                    ' entities so the values cannot break the reply markup. For example, a PrdID
                    ' of "A&B" is sent as "A&amp;B".
                    Return "<Data status='Suc'><prdid>" & System.Security.SecurityElement.Escape(strProductid) & "</prdid><oprtnName>" & System.Security.SecurityElement.Escape(strDescription) & "</oprtnName></Data>"
                ElseIf (intCount > 1) Then
                    ' Several matching rows produce the V564 message, as in the other lookups.
                    Return "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                Return "<Data status='Error'>" & objTdll.FNReadResource("V017", strlang, "MSG") & ":" & OprId & "</Data>"
            End If
        Catch err As Exception
            Throw
        End Try
        ' As in FnWSOperationId, a non-"0" status with zero rows ends here and returns Nothing.
        Return (Nothing)
    End Function
End Class
