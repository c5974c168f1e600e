Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.SAM
Imports System.Data.SqlClient
Imports System.IO

Namespace DALCommon
Public Class DAL_ImageDetl
#Region "PRIVATE DECLARATION"
    ''' <summary>
    ''' objTxn runs the procedures called directly here, such as CUS_sGetImgUploadPath.
    ''' </summary>
    Dim objTxn As New DAComCon
    Dim objTTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSobj As DataSet
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim StrLclRet(2) As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim strdetl As String
    Dim ObjXml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim colParam As New Collection
    Dim colparamname As New Collection
    Dim colnEntVar() As Collection
    Dim ds As New DataSet
    Dim strerrmsg As String
    Dim strxmlstring As String
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim mode As String
    Dim strscreen As String
    Dim strlang As String
    Dim intResult As Integer
    Dim strCrtdBy As String
    Dim strCrtdDt As String

#End Region


#Region "Generate XML STRING"

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get

        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


#End Region


#Region "SendSignature"

    ''' <summary>
    ''' Writes the bytes of File to FilePath, deleting any existing file first because
    ''' FileMode.CreateNew will not overwrite one. Every exception, such as a Nothing File or a
    ''' blank path, comes back as False.
    ''' </summary>
    Public Function SendSignature(ByVal UniqueID As String, Optional ByVal File() As Byte = Nothing, Optional ByVal FilePath As String = "") As Boolean
        Dim Fs As FileStream = Nothing
        Dim Fi As FileInfo

        Try
            ' When IsImpersonation returns True for the current Windows identity name, the delete
            ' and write run between ObjIMP.Logon and Logoff. Logoff runs in Finally even if the
            ' write fails.
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) = True Then
                ObjIMP.Logon(Global_asax.MachineName)
                Try
                    Fi = New FileInfo(FilePath)
                    If Fi.Exists Then
                        Fi.Delete()
                    End If
                    Fs = New FileStream(FilePath, FileMode.CreateNew)
                    Fs.Write(File, 0, File.Length)
                Finally
                    ObjIMP.Logoff()
                End Try
            Else
                Fi = New FileInfo(FilePath)
                If Fi.Exists Then
                    Fi.Delete()
                End If
                Fs = New FileStream(FilePath, FileMode.CreateNew)
                Fs.Write(File, 0, File.Length)
            End If
            Return True
        Catch
            Return False
        Finally
            ' The stream is closed on success and failure. Fs is still Nothing when the exception
            ' came before the stream opened.
            If Fs IsNot Nothing Then Fs.Close()
        End Try
    End Function

    ''' <summary>
    ''' Removes FilePath if it exists. A file that is already gone still gives True, so True means
    ''' the path is now free, not that something was deleted.
    ''' </summary>
    Public Function DeleteImage(ByVal UniqueID As String, Optional ByVal File() As Byte = Nothing, Optional ByVal FilePath As String = "") As Boolean
        Dim Fs As FileStream
        Dim Fi As FileInfo

        Try
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) = True Then
                ObjIMP.Logon(Global_asax.MachineName)
                Try
                    Fi = New FileInfo(FilePath)
                    If Fi.Exists Then Fi.Delete()
                Finally
                    ObjIMP.Logoff()
                End Try
            Else
                Fi = New FileInfo(FilePath)
                If Fi.Exists Then Fi.Delete()
            End If
            Return True
        Catch
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from CUS_sGetImgUploadPath, or "" when there is no
    ''' table or no row. Errors are rethrown.
    ''' </summary>
    Public Function FnGetImgUploadPath(ByVal UniqueID As String) As String
        Try
            Dim ds As New DataSet
            ds = objTxn.FuncSPRtnDS(UniqueID, "CUS_sGetImgUploadPath")
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                FnGetImgUploadPath = CStr(ds.Tables(0).Rows(0).Item(0))
            Else
                FnGetImgUploadPath = ""
            End If
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function
#End Region

#Region "Key checks and image"

    ''' <summary>
    ''' "-1" and the product's row as XML when the product exists (SAM_sPrdIDChk), else "0".
    ''' </summary>
    Public Function FunPrdIDChk(ByVal struniqueid As String, ByVal PrdID As String) As String()
        ' Each check hands the unique id, the procedure name and its key values, in the order
        ' written, to FnLookUp.
        Return FnLookUp(struniqueid, "SAM_sPrdIDChk", PrdID)
    End Function

    ''' <summary>
    ''' "-1" and the account's row when the branch holds that account of the product
    ''' (SAM_sAcctIDChk), else "0".
    ''' </summary>
    Public Function FunAcctIDChk(ByVal struniqueid As String, ByVal BrID As String, ByVal PrdID As String, ByVal AcctID As String) As String()
        ' The keys go positionally as BrID, PrdID, AcctID, so their order must match the
        ' procedure's parameters.
        Return FnLookUp(struniqueid, "SAM_sAcctIDChk", BrID, PrdID, AcctID)
    End Function

    ''' <summary>
    ''' "-1" and the customer's row when the customer exists (CUS_sCusIDChk), else "0".
    ''' </summary>
    Public Function FunCusIDChk(ByVal struniqueid As String, ByVal StrCusId As String) As String()
        Return FnLookUp(struniqueid, "CUS_sCusIDChk", StrCusId)
    End Function

    ''' <summary>
    ''' "-1" and the customer's images when at least one is stored (CUS_sImgIDChk), else "0".
    ''' </summary>
    Public Function FunImgIDChk(ByVal struniqueid As String, ByVal StrCusId As String) As String()
        Return FnLookUp(struniqueid, "CUS_sImgIDChk", StrCusId)
    End Function

    ''' <summary>
    ''' "-1" and the stored image of the customer for the purpose and image type (CUS_sImgSel):
    ''' ImgPath, the file's name under the ImgUpPath folder. "0" when there is none.
    ''' </summary>
    Public Function FunImgSel(ByVal strrandom As String, ByVal CustomerID As String, ByVal Purpose As String, ByVal ImgType As String) As String()
        ' strrandom takes the place of struniqueid here and goes to FnLookUp as its first
        ' argument.
        Return FnLookUp(strrandom, "CUS_sImgSel", CustomerID, Purpose, ImgType)
    End Function

#End Region

End Class
End Namespace
