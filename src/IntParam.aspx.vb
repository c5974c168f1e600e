' Fills a set of drop-down lists the first time the page loads, then registers a startup script
' that calls FnLoad in the browser. Page_Load calls FnFillCombo, which clears every list's
' selection and then calls the private overload once per list with a purpose code. That overload
' gets its rows from FnRtnListItem, which asks objcls for a DataSet keyed by the session ID and
' returns it as XML. The XML is turned back into a DataSet and copied into the list items.
' FuncInitComp separately reads a connection string and database type into page fields.
Option Explicit On
#Region "  Imports  "
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports TTtext.FRW

#End Region

Partial Class IntParam
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The placeholder declaration below is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region " Global Declarations "
    Dim objtdll As New StrManip
    Dim objXmlMsg As New clsXMLMessage
    Dim ObjTHEMEPROCBS As New CBS_Config
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objcls As New DAL_WELNONO.clsWELNONO
    Dim CnobjSQL As SqlConnection
    Dim CnobjOLE As OleDbConnection
    Dim colPurpose As Collection
    Dim colParam As Collection

    Dim DSObj As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader

    ''' <summary>
    ''' Set only by FuncInitComp from CBS_Config.
    ''' </summary>
    Dim P_CnStr As String
    Dim P_strType As String
#End Region
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Postbacks skip this so the clear and reload do not wipe the user's choices.
            If Not IsPostBack Then
                Call FnFillCombo()
                Dim scriptText As String = "<script language=javascript>FnLoad();closing=true</script>"
                ' The key "Load" registers the script once, and it runs after the form's controls
                ' are rendered.
                RegisterStartupScript("Load", scriptText)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Function FnFillCombo()
        Try
            ' Resets every list's selection before its items are rebuilt.
            Call FnClearSelection()
            FnFillCombo(CBOIRT, "IRT")
            FnFillCombo(CBOICT, "ICT")
            FnFillCombo(CBOICOMPF, "CMP")
            ' The code "RFT" is shared by six lists, and each call runs its own lookup, so they
            ' all get the same items.
            FnFillCombo(CBOCOMPFT, "RFT")
            FnFillCombo(CBOICF, "ICF")
            FnFillCombo(CBOICFT, "RFT")
            FnFillCombo(CBOPDCT, "PDCT")
            FnFillCombo(CBOIRF, "RPF")
            FnFillCombo(CBORFT, "RFT")
            FnFillCombo(CBOIRPT, "RPYT")
            FnFillCombo(CBOICAPF, "ICAPF")
            FnFillCombo(CBOCAPFT, "RFT")
            FnFillCombo(CBOIAF, "IACRF")
            FnFillCombo(CBOAFT, "RFT")
            FnFillCombo(CBOIUT, "IUT")

            FnFillCombo(CBOIDF, "IDMF")
            FnFillCombo(CBODFT, "RFT")
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnClearSelection()
        Try

            CBOIRT.SelectedIndex = -1
            CBOICT.SelectedIndex = -1
            CBOICOMPF.SelectedIndex = -1
            CBOCOMPFT.SelectedIndex = -1
            CBOICF.SelectedIndex = -1
            CBOICFT.SelectedIndex = -1
            CBOPDCT.SelectedIndex = -1
            CBOIRF.SelectedIndex = -1
            CBORFT.SelectedIndex = -1
            CBOIRPT.SelectedIndex = -1
            CBOICAPF.SelectedIndex = -1
            CBOCAPFT.SelectedIndex = -1
            CBOIAF.SelectedIndex = -1
            CBOAFT.SelectedIndex = -1
            CBOIDF.SelectedIndex = -1
            CBODFT.SelectedIndex = -1
            CBOIUT.SelectedIndex = -1
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' ctrlName is late-bound, so any object with a compatible Items collection works, and a
    ''' control without one fails only at run time.
    ''' </summary>
    Private Function FnFillCombo(ByVal ctrlName As Object, ByVal strPurpose As String)
        Try
            Dim objDs As New DataSet
            Dim objTmpset As DataSet
            Dim str() As String
            Dim ObjColl As Collection


            ObjColl = New Collection

            ' The lookup's DataSet is turned into XML and back into a DataSet before it is used.
            objTmpset = objtdll.FnXMLToDS(FnRtnListItem(strPurpose, objDs.GetXml), "")
            ctrlName.Items.Clear()
            ' This placeholder stays only when no rows come back. Otherwise the first row
            ' overwrites it, so rows A and B give exactly the items A and B.
            ctrlName.Items.Add(New ListItem("<Select>", "NA"))
            ' If the DataSet has no tables, this throws and the exception is rethrown to the
            ' caller.
            With objTmpset.Tables(0)
                If .Rows.Count > 0 Then
                    For intCnt As Integer = 0 To .Rows.Count - 1
                        ' With two or more columns, column 0 is the text and column 1 the value.
                        ' With one column, its text is used as both.
                        If .Columns.Count > 1 Then
                            If intCnt = 0 Then
                                ctrlName.Items(0).Text = .Rows(intCnt)(0)
                                ctrlName.Items(0).Value = .Rows(intCnt)(1)
                            Else
                                ctrlName.Items.Add(New ListItem(CType(.Rows(intCnt)(0), String), .Rows(intCnt)(1)))
                            End If
                        Else
                            If intCnt = 0 Then
                                ctrlName.Items(0).Text = .Rows(intCnt)(0)
                                ctrlName.Items(0).Value = .Rows(intCnt)(0)
                            Else
                                ctrlName.Items.Add(New ListItem(CType(.Rows(intCnt)(0), String), CType(.Rows(intCnt)(0), String)))
                            End If
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
        Try
            Dim objChildDs As New DataSet

            ' Runs before every lookup, so each list fill repeats the initialisation.
            objcls.FuncInitComp()
            ' The key "IPRM_" plus the session ID ties the lookup to the current user's session.
            objChildDs = objcls.FnRtnListItem("IPRM_" + Session.SessionID, strPurpose, Nothing, Nothing)
            Return objtdll.FnDSToXML(objChildDs)

        Catch ex As Exception
            Throw
        End Try
    End Function
    Function FuncInitComp()
        Try

            ' Reads the connection string and database type from CBS_Config.
            P_CnStr = ObjTHEMEPROCBS.GetCnStr
            P_strType = ObjTHEMEPROCBS.GetDBType


        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

End Class
