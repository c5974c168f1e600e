' Serves a customer image screen. Each public method unpacks the screen's XML message into the
' shared dataset and session-variable collection, runs key validation through the business layer,
' then fetches, inserts or deletes the image record through the data layer, and packs the outcome
' back into XML. Results are two-element string arrays in which "-1" marks success and "0" a
' validation stop or failure. Save and delete open a connection keyed by an id built from user,
' menu and timestamp, begin a read-committed transaction only once their checks pass, then commit
' or roll back on the status. A Finally block closes the connection and rolls back while the
' transaction flag is still "Y".
Namespace OMCommon


    Public Class OM_Image_Approve
        ''' <summary>
        ''' Helper objects are created once per instance and reused by every call; the fields below
        ''' are likewise overwritten by each call, so values from one request do not survive into
        ''' the next.
        ''' </summary>
        Private objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config()
        Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objSys As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private objBL As New WELNONO.BLCommon.BL_Image
        Private objdal As New WELNONO.DALCommon.DAL_Image_Approve

        ''' <summary>
        ''' Filled from the incoming XML by FuncGetXMLString at the start of each method; its first
        ''' rows of CUS_tCusMst, CUS_tImgDetl and TBLCONTROL carry the screen fields.
        ''' </summary>
        Private ds As DataSet
        Private strerrmsg, _ScrXmlSchema As String
        Private strCrtdBy, strCrtdDt, strScrMnVal, strconn As String
        ''' <summary>
        ''' Returned by reference from the public methods, so every call hands back this same array
        ''' instance; a caller keeping an earlier result sees its contents change on the next call.
        ''' </summary>
        Private StrRet(2), strScreen As String
        Private colparam As Collection
        Private ColnEntVar() As Collection

        Private _ScrXmlCaption As String
        Private strUnqID As String
        Private StrMnuId As String
        Private strCrtdDtTime As String
        Private strlang As String
        Private strScrID As String
        Private tranmode1 As Boolean
        ''' <summary>
        ''' Receives each layer's status/XML pair; element 0 decides commit or rollback at the end
        ''' of save and delete.
        ''' </summary>
        Private StrLclRet(2) As String
        Private tranmode2 As String
        ''' <summary>
        ''' "Y" only between BeginTransaction and the explicit commit or rollback, so Finally rolls
        ''' back only when an exception escapes while the transaction is open.
        ''' </summary>
        Private strtxnflag As String
        Private objCS As System.Configuration.ConfigurationSettings
        Private StrChkRet(2) As String
        ''' <summary>
        ''' Set True in delete only when the image file was found inside the upload folder.
        ''' </summary>
        Private Result As Boolean
        Private objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized

        ''' <summary>
        ''' Copies the operator's branch (session variable evBrId) into the control row and the
        ''' customer master, then returns the re-serialized message with status "-1" and touches no
        ''' database.
        ''' </summary>
        Public Function FnInitPage(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try
                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)


                ds.Tables("TBLCONTROL").Rows(0)("OprBrID") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")

                ' The customer's BrId is copied from the control row just set, so both carry the
                ' same branch value.
                ds.Tables("CUS_tCusMst").Rows(0)("BrId") = ds.Tables("TBLCONTROL").Rows(0)("OprBrID")


                StrRet(0) = "-1"
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                Return StrRet
            Catch
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Inserts a customer image: validate keys, check user rights via FuncChUsrID, check for an
        ''' existing image via FnImgExists, then insert inside a transaction.
        ''' </summary>
        Public Function FnSetToDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try

                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strconn = objBbkConfig.GetCnStr


                StrMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                strScrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")



                ' Connection key for objtxn, e.g. user "ab", menu "M 1", time "t 9" give "abM 1t
                ' 9", then "abM1t9" once spaces are removed; every objtxn call below must use this
                ' same key.
                strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
                strUnqID = Replace(strUnqID, " ", "")


                ' Reads the first row of each table; an empty table throws before any connection
                ' is opened.
                Dim cusid As String = ds.Tables.Item("CUS_tCusMSt").Rows(0)("CusID")
                Dim nimgtype As String = ds.Tables.Item("CUS_tImgDetl").Rows(0)("ImgType")

                tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)
                Dim strresult As String = "-1"
                objBL.ScrXmlSchema = _ScrXmlSchema
                objBL.ScrXmlCaption = _ScrXmlCaption
                ' The dataset is re-serialized so validation sees the same XML the insert will
                ' use; status "0" returns the validator's message XML unchanged, and Finally still
                ' closes the connection.
                StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))


                If (StrLclRet(0) = "0") Then
                    StrRet(0) = StrLclRet(0)
                    StrRet(1) = StrLclRet(1)
                    Return StrRet
                End If

                ' Only status "-1" lets the insert go ahead; any other status yields message P008.
                StrLclRet = objdal.FuncChUsrID(strUnqID, cusid, nimgtype, strCrtdBy)


                If (StrLclRet(0) = "-1") Then
                    'business rule

                    StrChkRet = objBL.FnImgExists(strUnqID, strXml)
                    ' The insert runs only when FnImgExists reports "0"; any other status returns
                    ' its XML with status "0" and nothing is written.
                    If (StrChkRet(0) = "0") Then

                        ' The transaction begins after all checks, so an early return never leaves
                        ' one open.
                        tranmode2 = objtxn.FuncBeginTransaction(strUnqID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.TTReadCommitted)
                        strtxnflag = "Y"

                        objdal.ScrXmlSchema = _ScrXmlSchema
                        objdal.ScrXmlCaption = _ScrXmlCaption
                        StrLclRet = objdal.FuncInsImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))

                        If (StrLclRet(0) <> "-1") Then
                            strresult = "0"
                        End If

                        ' GetPath is set after the insert, so the upload path reaches the returned
                        ' XML but not the inserted data.
                        Dim stFetpath As String = System.Configuration.ConfigurationSettings.AppSettings.Get("ImgUpPath")
                        ds.Tables("TBLCONTROL").Rows(0)("GetPath") = stFetpath


                        ' On success the key fields are blanked so the screen comes back empty,
                        ' and message P003 is appended.
                        If (StrLclRet(0) = "-1") Then
                            ds.Tables("CUS_tImgDetl").Rows(0)("ImgType") = ""
                            ds.Tables("CUS_tCusMst").Rows(0)("DBrId") = ""
                            ds.Tables("CUS_tCusMst").Rows(0)("BrId") = ""
                            ds.Tables("CUS_tCusMst").Rows(0)("DCusID") = ""
                            ds.Tables("CUS_tCusMst").Rows(0)("CusID") = ""

                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P003", "PROCESS", objTDll.FNReadResource("P003", strlang, "MSG"), "")
                            StrLclRet(1) = strerrmsg
                            ' FuncSetXMLString carries strerrmsg inside the returned XML, so this
                            ' value replaces the plain message assigned just above.
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                            StrLclRet(0) = "-1"


                        Else
                            ' Insert failure: E001 is appended and the non "-1" status leads to
                            ' rollback below.
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                            StrLclRet(1) = strerrmsg
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        End If

                    Else

                        StrRet(0) = "0"
                        StrRet(1) = (StrChkRet(1))
                        Return StrRet

                    End If
                Else

                    ' Rights check failed: message P008 is returned with status "-1"; no
                    ' transaction was begun on this path.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P008", "PROCESS", objTDll.FNReadResource("P008", strlang, "MSG"), "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    StrLclRet(0) = "-1"

                End If

                ' Commit only on "-1"; flag set to "N" so Finally does not roll back a second
                ' time.
                If (StrLclRet(0) = "-1") Then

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

                ' Reached when an exception escaped after BeginTransaction; the connection is
                ' closed on every path.
                If (strtxnflag = "Y") Then
                    objtxn.FuncRollbackTransaction(strUnqID)
                End If
                objtxn.FuncCloseConnection(strUnqID)
            End Try
        End Function
        ''' <summary>
        ''' Looks up the stored image for the customer and image type and returns its path as a
        ''' handler URL; no transaction is opened.
        ''' </summary>
        Public Function FnFetchFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try

                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strconn = objBbkConfig.GetCnStr

                StrMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                strScrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")

                Dim entid As String
                Dim imgpath As String
                Dim nimgtype As String
                Dim comp As String

                Dim stFetpath As String = System.Configuration.ConfigurationSettings.AppSettings.Get("ImgUpPath")
                strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
                strUnqID = Replace(strUnqID, " ", "")
                tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)
                objBL.ScrXmlSchema = _ScrXmlSchema
                objBL.ScrXmlCaption = _ScrXmlCaption
                StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))

                ' Validation status "0" leaves StrLclRet as the validator returned it, and that is
                ' what the method returns.
                If (StrLclRet(0) = "0") Then

                Else

                    Dim ImgRet As DataSet

                    entid = ds.Tables.Item("CUS_tCusMSt").Rows(0)("CusID")
                    comp = "CUS"
                    nimgtype = ds.Tables.Item("CUS_tImgDetl").Rows(0)("ImgType")

                    ' Component code is fixed to "CUS"; status "-1" means a record was found and
                    ' element 1 holds it as XML.
                    StrLclRet = objdal.FunImgSel(strUnqID, entid, comp, nimgtype)

                    If (StrLclRet(0) = "-1") Then

                        ImgRet = New DataSet

                        ImgRet = objTDll.FnXMLToDS(StrLclRet(1), "")

                        ' Uses the first row of the first table, e.g. stored path "a.jpg" becomes
                        ' "ImageFile.ashx?imageName=a.jpg"; a result with no rows throws.
                        imgpath = "ImageFile.ashx?imageName=" + ImgRet.Tables(0).Rows(0)("ImgPath")
                        ds.Tables.Item("CUS_tImgDetl").Rows(0)("ImgPath") = imgpath

                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        StrLclRet(0) = "-1"


                    Else

                        ' No image found: status "0" with message V017.
                        StrLclRet(0) = "0"
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "PROCESS", objTDll.FNReadResource("V017", strlang, "MSG"), "")
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                    End If

                End If
                StrRet(0) = StrLclRet(0)
                StrRet(1) = StrLclRet(1)
                Return StrRet

            Catch
                Throw

            Finally
                objtxn.FuncCloseConnection(strUnqID)
            End Try
        End Function


        ''' <summary>
        ''' Deletes a customer image: validate keys, locate the stored record, then remove the
        ''' record and its file inside a transaction, impersonating when the current Windows
        ''' identity requires it.
        ''' </summary>
        Public Function FnDeleteFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try

                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strconn = objBbkConfig.GetCnStr

                StrMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                strScrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")


                strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
                strUnqID = Replace(strUnqID, " ", "")

                tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)


                objBL.ScrXmlSchema = _ScrXmlSchema
                objBL.ScrXmlCaption = _ScrXmlCaption
                StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                If (StrLclRet(0) = "0") Then
                    StrRet(0) = StrLclRet(0)
                    StrRet(1) = StrLclRet(1)
                    Return StrRet
                Else

                    'business rule
                    StrChkRet = objBL.FnImgExists(strUnqID, strXml)

                    ' Status "-1" means the image record exists and element 1 holds it as XML.
                    If (StrChkRet(0) = "-1") Then
                        Dim Images As New DataSet
                        Dim str As String = StrChkRet(1)
                        objXMLMsg.FuncGetXMLString(str, ColnEntVar, Images, strerrmsg, _ScrXmlSchema)

                        ' The stored ImgPath replaces the one sent by the client, so the file to
                        ' delete comes from the database record, not the request.
                        ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath") = Images.Tables("CUS_tImgDetl").Rows(0)("ImgPath")
                        ' Clears messages gathered so far, so only the delete outcome's message is
                        ' appended below.
                        strerrmsg = "<ERRMSG></ERRMSG>"

                        tranmode2 = objtxn.FuncBeginTransaction(strUnqID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.TTReadCommitted)
                        strtxnflag = "Y"

                        objdal.ScrXmlSchema = _ScrXmlSchema
                        objdal.ScrXmlCaption = _ScrXmlCaption
                        ' Folder that FnImgFileInBase confines the file path to.
                        Dim Filepath As String = objdal.FnGetImgUploadPath(strUnqID)

                        'File Exist Check Through Impersonation

                        Dim ObjImpersonate As New WELNONO.SAM.ClsSecurity
                        ' Stays False if the file is missing, lies outside the folder, or an
                        ' exception occurs.
                        Result = False
                        ' When impersonation applies, the file check and deletion run under the
                        ' logged-on identity; Logoff in the inner Finally ends it even if deletion
                        ' throws.
                        If ObjImpersonate.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name) = True Then

                            ObjImpersonate.Logon(Global_asax.MachineName)
                            Try
                                ' Nothing when the stored path resolves outside the upload folder,
                                ' which skips both deletions.
                                Dim toDeleteFile As System.IO.FileInfo = FnImgFileInBase(Filepath, ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath").ToString())

                                If toDeleteFile IsNot Nothing AndAlso toDeleteFile.Exists Then
                                    ' The record is deleted first, inside the transaction; the
                                    ' file is removed only after the record delete reports "-1".
                                    StrLclRet = objdal.FnDelImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                                    If StrLclRet(0) = "-1" Then
                                        toDeleteFile.Delete()
                                    End If
                                    Result = True
                                End If
                            Finally
                                ObjImpersonate.Logoff()
                            End Try

                        Else

                            ' Same steps as the impersonated branch, run under the process's own
                            ' identity.
                            Dim toDeleteFile As System.IO.FileInfo = FnImgFileInBase(Filepath, ds.Tables("CUS_tImgDetl").Rows(0)("ImgPath").ToString())

                            If toDeleteFile IsNot Nothing AndAlso toDeleteFile.Exists Then
                                StrLclRet = objdal.FnDelImg(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                                If StrLclRet(0) = "-1" Then
                                    toDeleteFile.Delete()
                                End If
                                Result = True
                            End If

                        End If

                        ' Result is True only when the file was found inside the upload folder.
                        ' The record is removed first and the file only once that succeeds. A
                        ' missing file leaves the record in place.
                        If Result = True Then

                            If StrLclRet(0) = "-1" Then
                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P002", "PROCESS", objTDll.FNReadResource("P002", strlang, "MSG"), "")
                                StrLclRet(0) = "-1"
                                StrLclRet(1) = strerrmsg
                                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                            Else
                                ' Record delete failed: its status stays non "-1", so the
                                ' transaction is rolled back below.
                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                                StrLclRet(1) = strerrmsg
                                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                            End If
                        Else
                            ' File not found inside the folder: status "0" forces rollback and
                            ' message E001.
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                            StrLclRet(0) = "0"
                            StrLclRet(1) = strerrmsg
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        End If

                    Else

                        ' No stored image: status "0" with message V017.
                        StrLclRet(0) = "0"
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "PROCESS", objTDll.FNReadResource("V017", strlang, "MSG"), "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                    End If


                End If

                ' Commit only on "-1"; any other status undoes the record delete. The file was
                ' already deleted only on "-1", so a rollback never follows a file removal.
                If (StrLclRet(0) = "-1") Then

                    objtxn.FuncCommitTransaction(strUnqID)

                    strtxnflag = "N"
                Else
                    objtxn.FuncRollbackTransaction(strUnqID)
                    strtxnflag = "N"
                End If

                StrRet(0) = StrLclRet(0)
                StrRet(1) = StrLclRet(1)
                Return StrRet

            Catch ex As System.Exception


                Throw

            Finally
                If Result = False Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "E001", "ERROR", objTDll.FNReadResource("E001", strlang, "MSG"), "")
                    StrLclRet(0) = "0"
                    StrLclRet(1) = strerrmsg
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                End If


                ' Rolls back if an exception escaped while the transaction was open; the
                ' connection is always closed.
                If (strtxnflag = "Y") Then
                    objtxn.FuncRollbackTransaction(strUnqID)
                End If

                objtxn.FuncCloseConnection(strUnqID)
            End Try
        End Function
        ''' <summary>
        ''' Returns a list for strPurpose as XML; the lookup key joins menu, user and time without
        ''' removing spaces, unlike the other methods.
        ''' </summary>
        Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
            Try
                ' These locals hide the colparam field; both collections are passed empty to
                ' FnRtnListItem.
                Dim colhdr, colparam As New Collection

                ds = New DataSet
                ' The component is initialized before the list query runs.
                ObjWELNONO.FuncInitComp()
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")

                strUnqID = strScreen & strCrtdBy & strCrtdDt


                Select Case strPurpose
                    Case "BSOPR"
                    Case "CY"

                End Select
                ds = ObjWELNONO.FnRtnListItem(strUnqID, strPurpose, colhdr, colparam)

                Return objTDll.FnDSToXML(ds)

            Catch
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Echoes the incoming message back re-serialized with status "-1"; no database work is
        ''' done.
        ''' </summary>
        Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String, Optional ByVal AllowOverride As Boolean = False)

            objXMLMsg.FuncGetXMLString(xmlstr, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)

            StrRet(0) = "-1"
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return StrRet
        End Function

        ''' <summary>
        ''' Schema passed to FuncGetXMLString and copied onto objBL and objdal before their calls;
        ''' set it before calling the public methods.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Adds a string column to the first table and sets it in the first row; an existing column
        ''' of that name makes Columns.Add throw, and an empty table makes the row access throw.
        ''' </summary>
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                DSet.Tables(0).Columns.Add(ItmName, type:=System.Type.GetType("System.String"))
                DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
            Catch ex As System.Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Resolves both paths to absolute form and returns Nothing when the name escapes the base
        ''' folder, e.g. base "C:\img" with name "..\x.jpg" resolves to "C:\x.jpg", which lacks the
        ''' prefix "C:\img\". The trailing "\" on the root stops "C:\img2\x.jpg" from passing as
        ''' inside "C:\img". The comparison ignores case.
        ''' </summary>
        Private Function FnImgFileInBase(ByVal strBase As String, ByVal strName As String) As System.IO.FileInfo
            Dim strRoot As String = System.IO.Path.GetFullPath(strBase & "\")
            Dim strFull As String = System.IO.Path.GetFullPath(strBase & "\" & strName)
            If Not strFull.StartsWith(strRoot, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If
            Return New System.IO.FileInfo(strFull)
        End Function

        ''' <summary>
        ''' Caption copied onto objBL and objdal before their calls, alongside ScrXmlSchema.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property

    End Class

End Namespace
