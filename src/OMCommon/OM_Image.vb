' Saves and deletes image records for a screen, and prepares that screen's initial data. Each
' public method takes screen XML and parses it into the shared DataSet `ds` and the
' entity-variable collection `ColnEntVar`. It returns a two-element string array: "-1" in the
' first element means the request went through, "0" means it was stopped, and the reply XML is in
' the second. Save and delete open a connection keyed by an ID built from request values. They
' then run key validation and an image-existence check through BL_Image, and write through
' DAL_Image inside a ReadCommitted transaction that is committed only when the result is "-1".
' Delete also removes the image file, but only after confirming that its resolved path stays
' inside the upload folder.
Imports WELNONO.DAL_WELNONO
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.WELNONOGEN
Imports WELNONO.BLCommon
Imports WELNONO.DALCommon
Imports System.Configuration
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.CBS_Compression
Imports System.IO

Namespace OMCommon
''' <summary>
''' Request data lives in instance fields (`ds`, `ColnEntVar`, `strerrmsg`, `strUnqID`, `StrRet`)
''' that every call overwrites. Two calls running at the same time on one instance would therefore
''' overwrite each other's state.
''' </summary>
Public Class OM_Image

    '------------------------------------------------------------------------'
    '   Class Name          : OM_Image
    '   Base     Class      : No Base Class
    '   Derived  Class(s)   : no Derived class
    '   Purpose             : Methods and properties used for fetching or 
    '                         modifying the data contained in data set
    '                         sent from UI or DataBase.
    '------------------------------------------------------------------------'

#Region "Global Declarations"

    Private objBbkConfig As New CBS_Config
    Private ObjTHEMEPROCBS As New DAL_WELNONO.clsWELNONO
    Private objTDll As New StrManip
    Private objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private objSys As New StrManip
    Private objtxn As New DAComCon
    Private objBL As New BL_Image
    Private objdal As New DAL_Image
    Dim ds As DataSet
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim strCrtdBy, strCrtdDt, strScrMnVal As String
    Private strconn As String
    ''' <summary>
    ''' The same array is handed back by each method rather than a new one. A caller that keeps an
    ''' earlier result will see it change on the next call.
    ''' </summary>
    Private StrRet(2) As String
    Private strScreen As String
    Private colparam As Collection
    Private ColnEntVar() As Collection
    Private _ScrXmlCaption As String
    Private strUnqID, StrMnuId, strCrtdDtTime, strlang, strScrID As String
    ''' <summary>
    ''' These two fields keep the results of creating the connection and beginning the transaction.
    ''' No branch in this class reads them.
    ''' </summary>
    Private tranmode1 As Boolean
    Private StrLclRet(2) As String

#End Region

    Private tranmode2 As String
    ''' <summary>
    ''' Holds "Y" while a transaction begun here is still open. The Finally blocks roll back only
    ''' when it is still "Y", so an exception thrown between begin and commit ends in a rollback.
    ''' </summary>
    Private strtxnflag As String
    Dim objCS As ConfigurationSettings
    Dim StrChkRet() As String
    Dim Result As Boolean

#Region "Methods"

#Region "Set Modifying Methods"


    'Function for InitPage Validation
    Public Function FnInitPage(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        ' Requires TBLCONTROL and CUS_tCusMst to each have a row 0. If either is missing, the
        ' indexing throws and the exception is rethrown unchanged.
        Try
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)

            ' The branch held in entity variable evBrId becomes the operating branch and is copied
            ' into the master row. The reply form therefore opens on the user's branch.
            ds.Tables("TBLCONTROL").Rows(0)("OprBrID") = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evBrId")

            ds.Tables("CUS_tCusMst").Rows(0)("BrId") = ds.Tables("TBLCONTROL").Rows(0)("OprBrID")
            ' The initial load always reports "-1", returning the adjusted dataset as XML.
            StrRet(0) = "-1"

            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

            Return StrRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Data takes this path: parse, validate keys, check whether the image is already recorded,
    ''' insert inside a transaction, attach the upload path, then commit or roll back. Every exit
    ''' goes through the Finally block, which closes the keyed connection.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
            'Connection Creation for the constructors
            Dim ImgPath As String
            strconn = objBbkConfig.GetCnStr
            StrMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strScrID = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            ' The connection key is the user, menu and timestamp joined with spaces removed. For
            ' example, "ADMIN", "MNU7" and "12 34" give "ADMINMNU71234". The same key must reach
            ' every later call (begin, commit, rollback, close) so they act on this connection.
            strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
            strUnqID = Replace(strUnqID, " ", "")
            tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)

            objBL.ScrXmlSchema = Me._ScrXmlSchema
            objBL.ScrXmlCaption = Me._ScrXmlCaption
            ' Validation receives the current dataset serialized again, not the raw input. A "0"
            ' here ends the call with the validator's reply before any transaction is opened.
            StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
            If StrLclRet(0) = "0" Then
                StrRet(0) = StrLclRet(0)
                StrRet(1) = StrLclRet(1)
                Return StrRet
            End If

            ' The insert goes ahead only when this check reports "0". Any other result returns "0"
            ' with the check's own reply XML, and no transaction is begun.
            StrChkRet = objBL.FnImgExists(strUnqID, strXml)

            If StrChkRet(0) = "0" Then


                'Transaction 1
                tranmode2 = objtxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                objdal.ScrXmlSchema = Me._ScrXmlSchema
                objdal.ScrXmlCaption = Me._ScrXmlCaption
                ' Whatever FuncInsImg puts in its first element decides the commit or rollback
                ' further down.
                StrLclRet = objdal.FuncInsImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))

                ' An image type of exactly "Signature" selects the ImgUpPath_Sign setting. Every
                ' other type uses ImgUpPath.
                If ds.Tables("CUS_tImgDetl").Rows(0)("ImgType") = "Signature" Then
                    ImgPath = ConfigurationSettings.AppSettings.Get("ImgUpPath_Sign")
                Else
                    ImgPath = ConfigurationSettings.AppSettings.Get("ImgUpPath")
                End If

                ' The chosen folder goes back to the screen in both TBLCONTROL.GetPath and
                ' CUS_tCusMst.FULLPATH.
                ds.Tables("TBLCONTROL").Rows(0)("GetPath") = ImgPath
                ds.Tables("CUS_tCusMst").Rows(0)("FULLPATH") = ImgPath

                ' On a successful insert, the image type and the branch and customer IDs are
                ' blanked in the reply, and message P032 is appended.
                If StrLclRet(0) = "-1" Then
                    ds.Tables("CUS_tImgDetl").Rows(0)("ImgType") = ""
                    ds.Tables("CUS_tCusMst").Rows(0)("DBrId") = ""
                    ds.Tables("CUS_tCusMst").Rows(0)("BrId") = ""
                    ds.Tables("CUS_tCusMst").Rows(0)("DCusID") = ""
                    ds.Tables("CUS_tCusMst").Rows(0)("CusID") = ""
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P032", "PROCESS", objTDll.FNReadResource("P032", strlang, "MSG"), "")
                    ' This value is replaced on the next line. The message reaches the reply
                    ' through `strerrmsg`, which is passed to FuncSetXMLString.
                    StrLclRet(1) = strerrmsg
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    StrLclRet(0) = "-1"
                Else
                    ' On failure, E001 is appended and the first element is left as FuncInsImg
                    ' returned it, so the transaction is rolled back below.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                End If
            Else
                StrRet(0) = "0"
                StrRet(1) = StrChkRet(1)
                Return StrRet
            End If

            If StrLclRet(0) = "-1" Then
                ' Setting the flag to "N" after commit or rollback stops the Finally block from
                ' rolling back a second time.
                objtxn.FuncCommitTransaction(strUnqID)
                strtxnflag = "N"
            Else
                objtxn.FuncRollbackTransaction(strUnqID)
                strtxnflag = "N"
            End If
            StrRet(0) = StrLclRet(0)
            StrRet(1) = StrLclRet(1)

            Return StrRet
        Catch
            Throw
        Finally
            If strtxnflag = "Y" Then objtxn.FuncRollbackTransaction(strUnqID)
            ' The connection is closed on every exit, including the early returns taken before a
            ' transaction begins.
            objtxn.FuncCloseConnection(strUnqID)
        End Try
    End Function

    Public Function FnFetchFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletion runs only when FnImgExists reports "-1", and its second element must carry the
    ''' stored image-detail XML. The file path is taken from that stored row, not from the incoming
    ''' request.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Dim objds1 As DataSet
        Dim objsecurity As SAM.ClsSecurity
        Dim imgFolderPath As String
        Dim XmlCusImgDetl As String
        Try

            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)

            'Connection Creation for the constructors
            strconn = objBbkConfig.GetCnStr
            StrMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strScrID = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
            strUnqID = Replace(strUnqID, " ", "")
            tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)

            objBL.ScrXmlSchema = Me._ScrXmlSchema
            objBL.ScrXmlCaption = Me._ScrXmlCaption
            StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
            If StrLclRet(0) = "0" Then
                StrRet(0) = StrLclRet(0)
                StrRet(1) = StrLclRet(1)
                Return StrRet
            End If

            StrChkRet = objBL.FnImgExists(strUnqID, strXml)

            ' When the image is not found, the first element is "0" and message V017 is returned.
            ' The rollback below then runs without a transaction having been begun here.
            If StrChkRet(0) = "-1" Then

                objds1 = New DataSet

                XmlCusImgDetl = StrChkRet(1)

                ' This parse fills a separate DataSet, so only ImgPath is carried over into the
                ' request's `ds`.
                objXMLMsg.FuncGetXMLString(XmlCusImgDetl, ColnEntVar, objds1, strerrmsg, Me._ScrXmlSchema)

                ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath") = objds1.Tables("CUS_tImgDetl").Rows(0)("ImgPath")

                ' Resets the message block so that only messages from the delete itself are
                ' appended from here on.
                strerrmsg = "<ERRMSG></ERRMSG>"
                tranmode2 = objtxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"

                objdal.ScrXmlSchema = Me._ScrXmlSchema
                objdal.ScrXmlCaption = Me._ScrXmlCaption
                ' The upload folder comes from DAL_Image, read on the same keyed connection.
                imgFolderPath = objdal.FnGetImgUploadPath(strUnqID)

                objsecurity = New SAM.ClsSecurity
                Result = False

                ' When the current Windows identity calls for impersonation, a logon to
                ' Global_asax.MachineName wraps the file work. Logoff sits in a Finally block, so
                ' it runs even if the delete throws. The other branch performs the same steps
                ' without logon.
                If objsecurity.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) Then
                    objsecurity.Logon(Global_asax.MachineName)
                    Try

                        Dim strImgFile As String = imgFolderPath & "\" & ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath")
                        Dim objdirimgtodb As New FileInfo(strImgFile)
                        ' Both conditions must hold before FnDelImg is called: the path must
                        ' resolve inside the upload folder, and the file must exist.
                        If FnIsInFolder(imgFolderPath, strImgFile) AndAlso objdirimgtodb.Exists Then
                            StrLclRet = objdal.FnDelImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                            If StrLclRet(0) = "-1" Then
                                objdirimgtodb.Delete()
                            End If
                            ' Result only records that the path checks passed. Whether the delete
                            ' itself succeeded is judged from the first element of StrLclRet just
                            ' below.
                            Result = True
                        End If
                    Finally
                        objsecurity.Logoff()
                    End Try
                Else
                    ' Same steps as the impersonated branch, run under the current identity.
                    Dim strImgFile As String = imgFolderPath & "\" & ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath")
                    Dim objdirimgtodb As New FileInfo(strImgFile)
                    If FnIsInFolder(imgFolderPath, strImgFile) AndAlso objdirimgtodb.Exists Then
                        StrLclRet = objdal.FnDelImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                        If StrLclRet(0) = "-1" Then
                            objdirimgtodb.Delete()
                        End If
                        Result = True
                    End If
                End If

                ' The record is deleted first, and the file only once that succeeded. If the file is
                ' missing or resolves outside the folder, Result stays False and FnDelImg is not
                ' called.
                If Result Then
                    If StrLclRet(0) = "-1" Then
                        ' On success, P002 is appended, and the reply keeps "-1" so the
                        ' transaction is committed.
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P002", "PROCESS", objTDll.FNReadResource("P002", strlang, "MSG"), "")

                        StrLclRet(0) = "-1"
                        StrLclRet(1) = strerrmsg
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Else
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                    End If
                Else
                    ' Failing the path or existence check gives "0" with E001, which leads to a
                    ' rollback.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                    StrLclRet(0) = "0"
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                End If

            Else
                StrLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "PROCESS", objTDll.FNReadResource("V017", strlang, "MSG"), "")
                StrLclRet(1) = strerrmsg
                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            End If

            ' A commit happens only on "-1". Every other outcome rolls back the record delete, and
            ' in those outcomes the file was not deleted.
            If StrLclRet(0) = "-1" Then
                objtxn.FuncCommitTransaction(strUnqID)
                strtxnflag = "N"
            Else
                objtxn.FuncRollbackTransaction(strUnqID)
                strtxnflag = "N"
            End If
            StrRet(0) = StrLclRet(0)
            StrRet(1) = StrLclRet(1)
            Return StrRet
        Catch ex As Exception
            Throw
        Finally
            If Result = False Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                StrLclRet(0) = "0"
                StrLclRet(1) = strerrmsg
                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            End If
            ' A transaction still marked open at this point, for example after an exception, is
            ' rolled back before the connection is closed.
            If strtxnflag = "Y" Then objtxn.FuncRollbackTransaction(strUnqID)
            objtxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
#End Region

#Region "Combos Population"

    ''' <summary>
    ''' Fills a combo list for the purpose code given. The choice and condition collections are
    ''' passed to clsWELNONO.FnRtnListItem empty, and the resulting DataSet is returned as XML.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
        Dim ColCondtn As New Collection
        Dim ColChoice As New Collection
        Try
            ds = New DataSet
            ObjTHEMEPROCBS.FuncInitComp()
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' This key joins menu, user and timestamp in a different order from the save and
            ' delete key, and its spaces are not removed.
            strUnqID = strScreen & strCrtdBy & strCrtdDt

            Select Case strPurpose
                Case "BSOPR"
                Case "CY"
                Case Else

            End Select
            ds = ObjTHEMEPROCBS.FnRtnListItem(strUnqID, strPurpose, ColChoice, ColCondtn)
            Return objTDll.FnDSToXML(ds)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Call from Validate Methods "
    ''' <summary>
    ''' Parses the XML and returns it serialized again with "-1". The result is an array, although
    ''' the declared return type is Object.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String, Optional ByVal AllowOverride As Boolean = False) As Object

        objXMLMsg.FuncGetXMLString(xmlstr, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)

        StrRet(0) = "-1"

        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

        Return StrRet

    End Function

#End Region

    ''' <summary>
    ''' Checks containment by comparing full paths. "..\" segments are resolved first, and the base
    ''' always ends in a separator. For example, folder "C:\Img" gives base "C:\Img\". Then
    ''' "C:\Img\..\X\a.jpg" resolves to "C:\X\a.jpg" and gives False, and "C:\Img2\a.jpg" also gives
    ''' False because it does not start with "C:\Img\". The comparison ignores case.
    ''' </summary>
    Private Function FnIsInFolder(ByVal strFolder As String, ByVal strFilePath As String) As Boolean
        Dim strBase As String = Path.GetFullPath(strFolder & "\")
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then strBase &= Path.DirectorySeparatorChar
        Dim strFull As String = Path.GetFullPath(strFilePath)
        Return strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Adds a string column to the first table and sets it on row 0. The table must already have a
    ''' row, and adding a column name that already exists throws, which is rethrown unchanged.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()

        Catch ex As Exception

            Throw

        End Try

    End Function

#End Region

#Region "Property"

    ''' <summary>
    ''' The schema is passed to every XML parse and copied to BL_Image and DAL_Image before their
    ''' calls, so set it before calling any method.
    ''' </summary>
    Property ScrXmlSchema() As String
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property

    ''' <summary>
    ''' The caption is copied to BL_Image and DAL_Image together with the schema.
    ''' </summary>
    Property ScrXmlCaption() As String
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
        Get
            Return _ScrXmlCaption
        End Get
    End Property

#End Region


End Class
End Namespace
