Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.SAM
Imports System.Data.SqlClient
Imports System.IO

Namespace DALCommon
Public Class DAL_Image

#Region "PRIVATE DECLARATION"
    ''' <summary>
    ''' objTxn runs the stored procedures called directly in this class; it is called with the
    ''' unique id, the procedure name and, where needed, a Collection of positional parameters.
    ''' </summary>
    Dim objTxn As New DAComCon
    Dim objTTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSobj As DataSet
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' StrLclRet(2) has three slots, 0 to 2: slot 0 holds the flag "-1" or "0", slot 1 the XML, and
    ''' slot 2 is not set here.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim strdetl As String
    Dim ObjXml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim colParam As New Collection
    Dim colparamname As New Collection
    ''' <summary>
    ''' ds and colnEntVar are instance fields handed to FuncGetXMLString; FuncInsImg and FnDelImg
    ''' read them right after.
    ''' </summary>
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


#Region "GetCOMBranchNAme"

    ''' <summary>
    ''' Looks up the branch by strBrID through SAM_sCOMBranchName. A first table with at least one
    ''' row gives "-1" and the whole DataSet as XML; no table or no rows gives "0" and Nothing. The
    ''' array returned is the StrLclRet field itself, so a later call on the same instance rewrites
    ''' the array an earlier caller still holds.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            DSobj = New DataSet
            ' A new Collection on each call keeps the branch id as the only, first parameter.
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)
            If DSobj.Tables.Count <> 0 Then
                If DSobj.Tables(0).Rows.Count <> 0 Then
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTTDll.FnDSToXML(DSobj)

                    Return StrLclRet
                Else
                    StrLclRet(0) = "0"
                    StrLclRet(1) = Nothing
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"
                StrLclRet(1) = Nothing
                Return StrLclRet
            End If

        Catch ex As Exception
            ' Database errors are rethrown with their stack, not turned into "0".
            Throw
        End Try
    End Function

#End Region


#Region "GETXMLSTRING"

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get

        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    ''' <summary>
    ''' This is the schema that FuncInsImg and FnDelImg pass to the XML parser, so set it before
    ''' calling either.
    ''' </summary>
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
    ''' Writes File to FilePath, replacing any file already there, and returns True. Any exception,
    ''' such as a Nothing File (File.Length) or an empty FilePath (FileInfo), is turned into False.
    ''' When ObjIMP.IsImpersonation returns True for the current Windows identity name, the file
    ''' work runs between ObjIMP.Logon and Logoff.
    ''' </summary>
    Public Function SendSignature(ByVal UniqueID As String, Optional ByVal File() As Byte = Nothing, Optional ByVal FilePath As String = "") As Boolean
        Dim Fs As FileStream = Nothing
        Dim Fi As FileInfo

        Try
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) = True Then
                ObjIMP.Logon(Global_asax.MachineName)
                Try
                    Fi = New FileInfo(FilePath)
                    If Fi.Exists Then
                        ' The delete must come first because FileMode.CreateNew throws when the
                        ' file already exists.
                        Fi.Delete()
                    End If
                    Fs = New FileStream(FilePath, FileMode.CreateNew)
                    Fs.Write(File, 0, File.Length)
                Finally
                    ' Logoff is in Finally, so it follows Logon even when the delete or write
                    ' throws. The outer Catch still returns False.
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
            ' The stream is closed on both outcomes. Fs stays Nothing when the failure came before
            ' the stream opened, hence the check.
            If Fs IsNot Nothing Then Fs.Close()
        End Try
    End Function


    ''' <summary>
    ''' Deletes FilePath when it exists, using the same Logon/Logoff choice as SendSignature. A file
    ''' that is already gone still gives True; only an exception gives False.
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
    ''' Returns the first column of the first row from CUS_sGetImgUploadPath, which is called with
    ''' no parameters. No table or no row gives "" rather than Nothing.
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

#Region "Image details"

    ''' <summary>
    ''' "-1" when the customer is on file (CUS_sCusIDChk), else "0".
    ''' </summary>
    Public Function FunCusIDChk(ByVal struniqueid As String, ByVal StrCusId As String) As String()
        Return FnRun(struniqueid, "CUS_sCusIDChk", StrCusId)
    End Function

    ''' <summary>
    ''' "-1" and the XML of the approved image of the customer, purpose and type (CUS_sImgExist), or
    ''' "0" when there is none.
    ''' </summary>
    Public Function FunImgExist(ByVal struniqueid As String, ByVal StrCusId As String, ByVal StrPurpose As String, ByVal StrImageType As String) As String()
        Return FnRun(struniqueid, "CUS_sImgExist", StrCusId, StrPurpose, StrImageType)
    End Function

    ''' <summary>
    ''' Records the image of the screen XML (CUS_tCusMst CusID, CUS_tImgDetl Purpose, ImgType and
    ''' ImgPath), uploaded by evUsrId, to wait for approval (CUS_sInsImg): "-1" when it is recorded.
    ''' </summary>
    Public Function FuncInsImg(ByVal strUnqID As String, ByVal strXml As String) As String()
        ' The parse uses whatever ScrXmlSchema last set and fills ds and colnEntVar.
        ObjXml.FuncGetXMLString(strXml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        ' The uploader is taken from the evUsrId entity variable, not from a table in ds.
        strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
        ' Only row 0 of each table is read. A missing CUS_tImgDetl or CUS_tCusMst table, or an
        ' empty one, throws here.
        With ds.Tables("CUS_tImgDetl").Rows(0)
            ' The procedure gets these values in this order: CusID, Purpose, ImgType, ImgPath,
            ' uploader.
            Return FnRun(strUnqID, "CUS_sInsImg", ds.Tables("CUS_tCusMst").Rows(0)("CusID"), .Item("Purpose"), .Item("ImgType"), .Item("ImgPath"), strCrtdBy)
        End With
    End Function

    ''' <summary>
    ''' Removes the approved image of the screen XML (CUS_sDelImg): "-1" when it was removed.
    ''' </summary>
    Public Function FnDelImg(ByVal strUnqID As String, ByVal strXml As String) As String()
        ObjXml.FuncGetXMLString(strXml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        With ds.Tables("CUS_tImgDetl").Rows(0)
            ' Parses the screen XML the same way as FuncInsImg, but sends only CusID, Purpose and
            ' ImgType, without the path or the uploader.
            Return FnRun(strUnqID, "CUS_sDelImg", ds.Tables("CUS_tCusMst").Rows(0)("CusID"), .Item("Purpose"), .Item("ImgType"))
        End With
    End Function

#End Region

End Class
End Namespace
