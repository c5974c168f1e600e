Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Services.WebService

<System.Web.Services.WebService(Namespace:="http://tempuri.org/WELNONO/OWClrEntry")> _
Public Class OWClrEntry
    Inherits System.Web.Services.WebService

    Private objCmnCls As New clsUIFunctions
    ''' <summary>
    ''' Data-access object. Each web method passes its arguments to one of its functions and gets
    ''' back a string array. Element 0 is compared with "0", and element 1 holds the matching rows
    ''' as XML.
    ''' </summary>
    Private objOWClrDAl As New clsOWClrEntryService
    ''' <summary>
    ''' String helper used in two ways here. FnXMLToDS turns the XML from element 1 of a data-layer
    ''' array into a DataSet, and FNReadResource fetches message text for a key, a language and the
    ''' "MSG" category.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Read from the session once, when the service instance is built. It is then passed as the
    ''' language to every FNReadResource call, so error text follows the value stored under this
    ''' session key.
    ''' </summary>
    Dim strlang As String = Session.Item("evUsrBrwLang")

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' The constructor only runs the designer initialization; no lookup state is prepared here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Disposes the designer container only when called with disposing True, then lets the base
    ''' WebService release its own resources.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Resolves a branch ID to its BrName. A unique hit returns &lt;Data
    ''' status='Suc'&gt;name&lt;/Data&gt;, while ambiguity or a failed lookup returns status 'Error'
    ''' with localized text. For example, one row whose BrName is North gives &lt;Data
    ''' status='Suc'&gt;North&lt;/Data&gt;.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSBrID(ByVal BrID As String) As String
        Dim strresult As String
        ' The declared size does not matter, because the array is replaced by the one the data
        ' layer returns.
        Dim BrNameArr(2) As String
        Try
            BrNameArr = objOWClrDAl.FnDALBrid(BrID)
            ' A "0" in element 0 marks an unsuccessful lookup. Only other values lead to parsing
            ' element 1.
            If BrNameArr(0) <> "0" Then
                Dim ds As DataSet
                ds = objTdll.FnXMLToDS(BrNameArr(1), "")
                ' The row count decides the outcome: one row is a unique match, and more than one
                ' row is reported as an error instead of picking one.
                Dim MyCount As Integer = ds.Tables(0).Rows.Count
                If MyCount = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(BrNameArr(1), "").Tables(0).Rows(0).Item("BrName") + "</Data>"
                ElseIf MyCount > 1 Then
                    ' The V564 message key is used whenever several rows match, here and in every
                    ' other lookup in this class.
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The V017 text is followed by a colon and the submitted ID. Escape turns
                ' characters such as < and & into entities so the reply stays well-formed XML; for
                ' example, input A&B is echoed as A&amp;B.
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(BrID) & "</Data>"
            End If
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its stack trace, so the SOAP layer
            ' reports it to the caller as a fault.
            Throw
        End Try
        ' When the DataSet has zero rows, neither branch above assigns strresult, so Nothing is
        ' returned.
        Return strresult
    End Function

    ''' <summary>
    ''' Checks a product ID together with a menu ID. Unlike the other lookups, the reply text is
    ''' element 0 of the data-layer array itself in every branch, not a column value or a localized
    ''' message.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnChkValidPrdid(ByVal Prdid As String, ByVal MnuId As String) As String
        Dim strresult As String
        Dim ChlValPrdidArr(2) As String
        Dim ifNotExistORnot As Integer
        Try
            If IsDBNull(Prdid) Or Prdid = "" Then
                ' Assigning the integer 0 to the String parameter stores "0" through implicit
                ' conversion, so the data layer receives "0" instead of an empty string.
                Prdid = 0
            End If
            ChlValPrdidArr = objOWClrDAl.FnDALValidPrdid(Prdid, MnuId)
            If ChlValPrdidArr(0) <> "0" Then
                ifNotExistORnot = objTdll.FnXMLToDS(ChlValPrdidArr(1), "").Tables(0).Rows.Count
                If ifNotExistORnot = 1 Then
                    ' Example: if element 0 is "1" and the XML holds one row, the reply is <Data
                    ' status='Suc'>1</Data>.
                    strresult = "<Data status='Suc'>" & ChlValPrdidArr(0) & "</Data>"
                ElseIf ifNotExistORnot > 1 Then
                    strresult = "<Data status='Error'>" + ChlValPrdidArr(0) + "</Data>"
                End If
            Else
                ' This branch is reached only when element 0 is "0", so the reply is always <Data
                ' status='Error'>0</Data>.
                strresult = "<Data status='Error'>" + ChlValPrdidArr(0) + "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves a product ID through FnDALPrid and returns the PrdDesc column of the single
    ''' matching row. It uses the same status wrapping and message keys as the branch lookup.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSPrdID(ByVal PrdID As String) As String
        Dim strresult As String
        Dim PrdIdArr(2) As String
        Dim ifPrdIDPesent As Integer
        Try
            PrdIdArr = objOWClrDAl.FnDALPrid(PrdID)
            If PrdIdArr(0) <> "0" Then
                ifPrdIDPesent = objTdll.FnXMLToDS(PrdIdArr(1), "").Tables(0).Rows.Count
                If ifPrdIDPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(PrdIdArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "</Data>"
                ElseIf ifPrdIDPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' The raw PrdID is echoed only after escaping, so the reply remains parseable
                ' whatever the caller typed.
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(PrdID) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves an account ID through FnPdcAcctid to the Cusname column. One row gives status
    ''' 'Suc', several rows give the V564 text, and a "0" status gives V017 plus the escaped ID.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSPDCAcctID(ByVal Acctid As String) As String
        Dim strresult As String
        Dim AcctIDArr(2) As String
        Dim IfNotExist As Integer
        Try
            AcctIDArr = objOWClrDAl.FnPdcAcctid(Acctid)
            If AcctIDArr(0) <> "0" Then
                IfNotExist = objTdll.FnXMLToDS(AcctIDArr(1), "").Tables(0).Rows.Count
                If IfNotExist = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(AcctIDArr(1), "").Tables(0).Rows(0).Item("Cusname") + "</Data>"
                ElseIf IfNotExist > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(Acctid) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Returns PrdDesc for a product ID using FnDALBPVPrid. The reply shape matches FnWSPrdID, so
    ''' any difference in which products are accepted comes from the data-layer query.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSBPVPrdID(ByVal PrdID As String) As String
        Dim strresult As String
        Dim PrdVIdArr(2) As String
        Dim ifPrdVIDPesent As Integer
        Try
            PrdVIdArr = objOWClrDAl.FnDALBPVPrid(PrdID)
            If PrdVIdArr(0) <> "0" Then
                ifPrdVIDPesent = objTdll.FnXMLToDS(PrdVIdArr(1), "").Tables(0).Rows.Count
                If ifPrdVIDPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(PrdVIdArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "</Data>"
                ElseIf ifPrdVIDPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(PrdID) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Same flow as FnWSBPVPrdID but calls FnDALBPVPridST. The two methods differ only in that
    ''' data-layer call, and both read the PrdDesc column.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSBPVPrdIDST(ByVal PrdID As String) As String
        Dim strresult As String
        Dim PrdVIdArr(2) As String
        Dim ifPrdVIDPesent As Integer
        Try
            PrdVIdArr = objOWClrDAl.FnDALBPVPridST(PrdID)
            If PrdVIdArr(0) <> "0" Then
                ifPrdVIDPesent = objTdll.FnXMLToDS(PrdVIdArr(1), "").Tables(0).Rows.Count
                If ifPrdVIDPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(PrdVIdArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "</Data>"
                ElseIf ifPrdVIDPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(PrdID) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves a glheadid through FnDALglheadid. The success text is the PrdDesc column of the
    ''' single returned row, so the query must expose its description under that column name.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSglheadid(ByVal glheadid As String) As String
        Dim strresult As String
        Dim GlheadidArr(2) As String
        Dim ifglheadidPesent As Integer
        Try
            GlheadidArr = objOWClrDAl.FnDALglheadid(glheadid)
            If GlheadidArr(0) <> "0" Then
                ifglheadidPesent = objTdll.FnXMLToDS(GlheadidArr(1), "").Tables(0).Rows.Count
                If ifglheadidPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(GlheadidArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "</Data>"
                ElseIf ifglheadidPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(glheadid) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Same flow as FnWSglheadid but calls FnDALglheadidST. It reads the same PrdDesc column and
    ''' uses the same error messages.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSglheadidST(ByVal glheadid As String) As String
        Dim strresult As String
        Dim GlheadidArr(2) As String
        Dim ifglheadidPesent As Integer
        Try
            GlheadidArr = objOWClrDAl.FnDALglheadidST(glheadid)
            If GlheadidArr(0) <> "0" Then
                ifglheadidPesent = objTdll.FnXMLToDS(GlheadidArr(1), "").Tables(0).Rows.Count
                If ifglheadidPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(GlheadidArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "</Data>"
                ElseIf ifglheadidPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(glheadid) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Looks up a glheadid within a product. The success text joins PrdDesc and OptnTypeID with a
    ''' slash; for example, PrdDesc Loan and OptnTypeID 2 give &lt;Data
    ''' status='Suc'&gt;Loan/2&lt;/Data&gt;. Callers split on "/" and read the parts by position.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSglheadid_CRV(ByVal glheadid As String, ByVal PrdId As String) As String
        Dim strresult As String
        Dim POGSLArr(2) As String
        Dim ifglheadidPesent As Integer
        Try
            POGSLArr = objOWClrDAl.FnDALglheadid_CRV(glheadid, PrdId)
            If POGSLArr(0) <> "0" Then
                ifglheadidPesent = objTdll.FnXMLToDS(POGSLArr(1), "").Tables(0).Rows.Count
                If ifglheadidPesent = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(POGSLArr(1), "").Tables(0).Rows(0).Item("PrdDesc") + "/" + objTdll.FnXMLToDS(POGSLArr(1), "").Tables(0).Rows(0).Item("OptnTypeID") + "</Data>"
                ElseIf ifglheadidPesent > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                ' Only the glheadid is echoed in the error text; the PrdId argument is not.
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(glheadid) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves an account from branch, product, glheadid and account ID to ApplicantName. Unlike
    ''' the branch and product lookups, a zero-row result returns the data layer's XML unchanged
    ''' rather than a Data element, so callers must handle both shapes.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSAcctID3(ByVal BrId As String, ByVal PrdID As String, ByVal GlheadID As String, ByVal AcctId As String) As String
        Dim strresult As String
        Dim AcctArr(2) As String
        Dim AcctCnt As Integer
        Try
            AcctArr = objOWClrDAl.FnDALAcctid3(BrId, PrdID, GlheadID, AcctId)
            If AcctArr(0) <> "0" Then
                AcctCnt = objTdll.FnXMLToDS(AcctArr(1), "").Tables(0).Rows.Count
                If AcctCnt = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(AcctArr(1), "").Tables(0).Rows(0).Item("ApplicantName") + "</Data>"
                ElseIf AcctCnt > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    ' With zero rows, the unparsed XML from element 1 is passed straight back to
                    ' the caller.
                    strresult = AcctArr(1)
                End If
            Else
                ' Of the four keys, only AcctId appears in the error text.
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(AcctId) & "</Data>"
            End If

        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Same flow as FnWSAcctID3 without the glheadid key. It calls FnDALAcctid, returns
    ''' ApplicantName on a single match and returns the raw XML when no row comes back.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSAcctID(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Dim strresult As String
        Dim AcctArr(2) As String
        Dim AcctCnt As Integer
        Try
            AcctArr = objOWClrDAl.FnDALAcctid(BrId, PrdID, AcctId)
            If AcctArr(0) <> "0" Then
                AcctCnt = objTdll.FnXMLToDS(AcctArr(1), "").Tables(0).Rows.Count
                If AcctCnt = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(AcctArr(1), "").Tables(0).Rows(0).Item("ApplicantName") + "</Data>"
                ElseIf AcctCnt > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    strresult = AcctArr(1)
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(AcctId) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves a drawee bank code to the BnkName column through FnDALDrwBankCode. With zero rows
    ''' it returns the raw XML from element 1.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSDrwBankCode(ByVal BankCode As String) As String
        Dim strresult As String
        Dim Drw_bank_name(2) As String
        Dim AcctCnt As Integer
        Try
            Drw_bank_name = objOWClrDAl.FnDALDrwBankCode(BankCode)
            If Drw_bank_name(0) <> "0" Then
                AcctCnt = objTdll.FnXMLToDS(Drw_bank_name(1), "").Tables(0).Rows.Count
                If AcctCnt = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(Drw_bank_name(1), "").Tables(0).Rows(0).Item("BnkName") + "</Data>"
                ElseIf AcctCnt > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    strresult = Drw_bank_name(1)
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(BankCode) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Resolves a bank branch within a bank to OBBrName. Both codes go to FnDALDrwBankBrCode, but
    ''' only BankBrCode is echoed in the error text.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSDrwBankBrCode(ByVal BankCode As String, ByVal BankBrCode As String) As String
        Dim strresult As String
        Dim Drw_banksub_name(2) As String
        Dim AcctCnt As Integer
        Try
            Drw_banksub_name = objOWClrDAl.FnDALDrwBankBrCode(BankCode, BankBrCode)
            If Drw_banksub_name(0) <> "0" Then
                AcctCnt = objTdll.FnXMLToDS(Drw_banksub_name(1), "").Tables(0).Rows.Count
                If AcctCnt = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(Drw_banksub_name(1), "").Tables(0).Rows(0).Item("OBBrName") + "</Data>"
                ElseIf AcctCnt > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                Else
                    strresult = Drw_banksub_name(1)
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(BankBrCode) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Validates an account for a branch and product and returns several row values as one
    ''' slash-separated string. Clients read the parts by position, so changing the order or count
    ''' of fields breaks them. Zero rows return the raw XML.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSAcctIDCCCC(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String
        Dim strresult As String
        Dim AcctValCCCArr(2) As String
        Dim AcctCnt As Integer
        Try
            AcctValCCCArr = objOWClrDAl.FnDALAcctIDValCCC(BrId, PrdID, AcctId)
            If AcctValCCCArr(0) <> "0" Then
                AcctCnt = objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows.Count
                If AcctCnt = 1 Then
                    ' Fields are joined in this order: Acctid, Memlname, EMIamt, EMIamt, PrdID,
                    ' ChequeDate, ExpiryDt. For example, values A1, M, 500, P1, D1 and D2 produce
                    ' <Data status='Suc'>A1/M/500/500/P1/D1/D2</Data>.
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("Acctid") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("Memlname") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("EMIamt") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("EMIamt") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("PrdID") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("ChequeDate") + "/" + objTdll.FnXMLToDS(AcctValCCCArr(1), "").Tables(0).Rows(0).Item("ExpiryDt") + "</Data>"
                ElseIf AcctCnt > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"

                Else
                    ' The zero-row case returns element 1 unwrapped, matching the other account
                    ' lookups.
                    strresult = AcctValCCCArr(1)
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(AcctId) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Same flow as FnWSBrID but calls FnDALBridCCC and reads BrName. When no row is returned,
    ''' nothing assigns strresult.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSBrIDCCC(ByVal BrID As String) As String
        Dim strresult As String
        Dim BrArr(2) As String
        Try
            BrArr = objOWClrDAl.FnDALBridCCC(BrID)
            If BrArr(0) <> "0" Then
                Dim ds As DataSet
                ds = objTdll.FnXMLToDS(BrArr(1), "")
                Dim MyCount As Integer = ds.Tables(0).Rows.Count
                If MyCount = 1 Then
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(BrArr(1), "").Tables(0).Rows(0).Item("BrName") + "</Data>"
                ElseIf MyCount > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(BrID) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

    ''' <summary>
    ''' Looks up, for a branch ID, the single AcctID row returned by FnDALBRSAcctCCC. Several rows
    ''' give the V564 text, and a "0" status gives V017 with the escaped branch ID.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function FnWSBRSACCtCCC(ByVal BrID As String) As String
        Dim strresult As String
        Dim ClrAcctArr(2) As String
        Try
            ClrAcctArr = objOWClrDAl.FnDALBRSAcctCCC(BrID)
            If ClrAcctArr(0) <> "0" Then
                Dim ds As DataSet
                ds = objTdll.FnXMLToDS(ClrAcctArr(1), "")
                Dim MyCount As Integer = ds.Tables(0).Rows.Count
                If MyCount = 1 Then
                    ' The AcctID column of the only row becomes the success text.
                    strresult = "<Data status='Suc'>" + objTdll.FnXMLToDS(ClrAcctArr(1), "").Tables(0).Rows(0).Item("AcctID") + "</Data>"
                ElseIf MyCount > 1 Then
                    strresult = "<Data status='Error'>" + objTdll.FNReadResource("V564", strlang, "MSG") + "</Data>"
                End If
            Else
                strresult = "<Data status='Error'>" + objTdll.FNReadResource("V017", strlang, "MSG") & ":" & System.Security.SecurityElement.Escape(BrID) & "</Data>"
            End If
        Catch ex As Exception
            Throw
        End Try
        Return strresult
    End Function

End Class
