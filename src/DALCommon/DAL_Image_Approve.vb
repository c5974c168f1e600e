Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.SAM
Imports System.Data.SqlClient
Imports System.IO

Namespace DALCommon
Public Class DAL_Image_Approve

#Region "PRIVATE DECLARATION"
    ''' <summary>
    ''' objTxn runs the procedures called directly here. StrLclRet, ds and colnEntVar are instance
    ''' fields that keep their contents between calls.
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


#Region "GetCOMBranchNAme"

    ''' <summary>
    ''' Returns "-1" with the SAM_sCOMBranchName DataSet as XML when its first table has a row, else
    ''' "0". The branch id is the only parameter.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            ' ReDim makes a new three-slot array on every call, so each result is independent of
            ' earlier ones. Slot 1 starts as Nothing, which the "0" paths rely on instead of
            ' clearing it.
            ReDim StrLclRet(2)
            DSobj = New DataSet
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
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

        Catch ex As Exception
            ' Errors are rethrown rather than returned as "0".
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
    ''' FuncInsImg and FnDelImg give this schema to the XML parser, so it must be set before either
    ''' runs.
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
    ''' Saves File at FilePath and returns True, or False on any exception, including a Nothing File
    ''' or an empty path.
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
                        Fi.Delete()
                    End If
                    ' CreateNew fails on an existing file, which is why the file is deleted just
                    ' before.
                    Fs = New FileStream(FilePath, FileMode.CreateNew)
                    Fs.Write(File, 0, File.Length)
                Finally
                    ' Logoff sits in Finally so it follows Logon even when the delete or write
                    ' throws.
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
            ' Fs is Nothing when the stream never opened, so only an opened stream is closed.
            If Fs IsNot Nothing Then Fs.Close()
        End Try
    End Function


    ''' <summary>
    ''' Deletes FilePath when present, under the same Logon/Logoff rule. Returns True whether or not
    ''' a file was there, and False on any exception.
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
    ''' Returns the first column of the first row of CUS_sGetImgUploadPath, or "" when it returns no
    ''' table or no row.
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

#Region "Image approval"

    ''' <summary>
    ''' "-1" when an image of the customer and type waits for approval and was uploaded by a user
    ''' other than strCrtdBy (CUS_sImgChUsrID), else "0".
    ''' </summary>
    Public Function FuncChUsrID(ByVal strUnqID As String, ByVal cusid As String, ByVal nimgtype As String, ByVal strCrtdBy As String) As String()
        ' The strCrtdBy parameter shadows the strCrtdBy field, so the value sent is the caller's,
        ' not anything stored on the instance.
        Return FnRun(strUnqID, "CUS_sImgChUsrID", cusid, nimgtype, strCrtdBy)
    End Function

    ''' <summary>
    ''' "-1" and the XML of the image of the customer, purpose (comp) and type that waits for
    ''' approval (CUS_sImgSelUnAuth), or "0" when there is none.
    ''' </summary>
    Public Function FunImgSel(ByVal strUnqID As String, ByVal entid As String, ByVal comp As String, ByVal nimgtype As String) As String()
        Return FnRun(strUnqID, "CUS_sImgSelUnAuth", entid, comp, nimgtype)
    End Function

    ''' <summary>
    ''' Approves the waiting image of the screen XML (CUS_sApproveImg): "-1" when it is approved.
    ''' </summary>
    Public Function FuncInsImg(ByVal strUnqID As String, ByVal strXml As String) As String()
        ' Parses the screen XML with ScrXmlSchema into ds. Unlike the upload in DAL_Image, no user
        ' id is read from colnEntVar.
        ObjXml.FuncGetXMLString(strXml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        ' Only row 0 of CUS_tImgDetl and CUS_tCusMst is read; a missing or empty table throws.
        With ds.Tables("CUS_tImgDetl").Rows(0)
            Return FnRun(strUnqID, "CUS_sApproveImg", ds.Tables("CUS_tCusMst").Rows(0)("CusID"), .Item("Purpose"), .Item("ImgType"))
        End With
    End Function

    ''' <summary>
    ''' Removes the approved image of the screen XML (CUS_sDelImg): "-1" when it was removed.
    ''' </summary>
    Public Function FnDelImg(ByVal strUnqID As String, ByVal strXml As String) As String()
        ObjXml.FuncGetXMLString(strXml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        With ds.Tables("CUS_tImgDetl").Rows(0)
            ' Sends the same CusID, Purpose and ImgType values as FuncInsImg, but to CUS_sDelImg.
            Return FnRun(strUnqID, "CUS_sDelImg", ds.Tables("CUS_tCusMst").Rows(0)("CusID"), .Item("Purpose"), .Item("ImgType"))
        End With
    End Function

#End Region

End Class
End Namespace
