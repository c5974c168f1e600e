Imports WELNONO.WELNONOGEN
Namespace OMCommon
    ''' <summary>
    ''' Screen handler for image details. Each public method unpacks the screen XML through
    ''' objXMLMsg into ColnEntVar (session values such as evUsrId) and the ds tables, works on the
    ''' first row of those tables, and packs them back into XML. Results come back in a string
    ''' array: slot 0 is "-1" when the step worked and "0" with an appended message when it did not,
    ''' and slot 1 holds the rebuilt XML.
    ''' </summary>
    Public Class OM_ImageDetl
#Region "Global Constant"
        Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim ObjTHEMEPROCBS As New DAL_WELNONO.clsWELNONO
        Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
        Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim objSys As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim objBL As New BLCommon.BL_ImageDetl
        Dim objdal As New DALCommon.DAL_ImageDetl
        Dim ds As DataSet
        Dim strerrmsg As String
        Dim _ScrXmlSchema As String
        Dim strCrtdBy, strCrtdDt As String
        Dim strScrMnVal As String
        Dim strconn As String
        ''' <summary>
        ''' StrRet belongs to the instance and is returned by several methods, so each call
        ''' overwrites the array an earlier caller received. New String(2) gives three slots, 0 to
        ''' 2.
        ''' </summary>
        Dim StrRet() As String = New String(2) {}
        Dim strScreen As String
        Dim colparam As Collection
        Dim ColnEntVar() As Collection
        Dim _ScrXmlCaption As String
        Dim strUnqID, StrMnuId, strCrtdDtTime As String
        Dim strlang As String
        Dim strScrID As String
        Dim tranmode1 As Boolean
        Dim StrLclRet() As String = New String(2) {}
        Dim tranmode2 As String
        Dim strtxnflag As String
        Dim objCS As Configuration.ConfigurationSettings
        Dim StrChkRet() As String
        Dim Result As Boolean
#End Region

        Public Function FnInitPage(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try
                ' FuncGetXMLString fills ColnEntVar and ds by reference. The lines below therefore
                ' need ds to have a TBLCONTROL table with at least one row.
                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
                ' The branch from the session (evBrId) is written into both OprBrID and BrId, so
                ' the screen opens on the user's branch whatever the incoming XML held.
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrID") = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
                ds.Tables("TBLCONTROL").Rows(0).Item("BrId") = ds.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                StrRet(0) = "-1"
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                Return StrRet
            Catch
                Throw
            End Try
        End Function
        Public Function FnSetToDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try
            Catch
                Throw
            Finally
            End Try
        End Function
        Public Function FnFetchFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Dim StrTempPath As String
            Dim StrTempFetch As String
            Dim cusid As String
            Dim ImgType As String
            Dim Purpose As String
            Dim DsRet As DataSet
            Dim strTempImg As String = "ImageFile.ashx?imageName="

            Try
                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
                strconn = objBbkConfig.GetCnStr
                StrMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                strScrID = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evScrId")

                ' The key joins user, menu and timestamp and drops spaces. For example, "U1", "M5"
                ' and "10 30" give "U1M51030". The same key opens the connection, is passed to the
                ' business and DAL calls, and closes the connection in Finally.
                strUnqID = strCrtdBy & StrMnuId & strCrtdDtTime
                strUnqID = Replace(strUnqID, " ", "")
                tranmode1 = objtxn.FuncCreateConnection(strUnqID, strconn)
                ' The business object needs the schema and caption set before FnKeyvaldtn, which
                ' re-parses the XML built on the next line.
                objBL.ScrXmlSchema = _ScrXmlSchema
                objBL.ScrXmlCaption = _ScrXmlCaption
                StrLclRet = objBL.FnKeyvaldtn(strUnqID, objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg))
                ' A "0" from key validation is passed straight back with its own message XML, and
                ' the image table is not touched.
                If StrLclRet(0) = "0" Then
                Else
                    cusid = ds.Tables("TBLCONTROL").Rows(0).Item("CusID")
                    Purpose = ds.Tables("CUS_tImgDetl").Rows(0).Item("Purpose")
                    ImgType = ds.Tables("CUS_tImgDetl").Rows(0).Item("ImgType")
                    ' Customer, purpose and image type come from the first row of each table, and
                    ' FunImgSel looks up the stored image with them.
                    StrLclRet = objdal.FunImgSel(strUnqID, cusid, Purpose, ImgType)
                    If StrLclRet(0) = "-1" Then
                        'Return the thumbnail images added with virtual path of image
                        DsRet = New DataSet
                        DsRet = objTDll.FnXMLToDS(StrLclRet(1), "")
                        ' Only the first returned row is used. Its stored name becomes a handler
                        ' URL (for example, "a.jpg" gives "ImageFile.ashx?imageName=a.jpg"), which
                        ' replaces ImgPath in the screen data.
                        StrTempFetch = strTempImg + DsRet.Tables(0).Rows(0).Item("ImgPath")
                        ds.Tables("CUS_tImgDetl").Rows(0).Item("ImgPath") = StrTempFetch
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        StrLclRet(0) = "-1"
                    Else
                        StrLclRet(0) = "0"
                        ' When no image is found, resource message V017 in the user's browser
                        ' language is appended, and the screen data is returned unchanged with
                        ' status "0".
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
                ' This runs on success, after the validation branch and on exceptions, so closing
                ' the connection under strUnqID is attempted on every path.
                objtxn.FuncCloseConnection(strUnqID)
            End Try
        End Function
        Public Function FnDeleteFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try
            Catch
                Throw
            End Try
        End Function
        Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String, Optional ByVal AllowOverride As Boolean = False) As String
            Dim InputCollection, retcollection As Collection
            Dim strbankcode As String
            Try
                InputCollection = New Collection
                retcollection = New Collection
                ' ds is replaced with a new DataSet here, so data left by an earlier call on this
                ' instance is not reused.
                ds = New DataSet
                ObjTHEMEPROCBS.FuncInitComp()
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strCrtdBy = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strCrtdDt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                ' This key is built as menu, user and date-time and keeps any spaces, unlike the
                ' key in FnFetchFrmDB.
                strUnqID = strScreen & strCrtdBy & strCrtdDt
                Select Case strPurpose
                    Case "BSOPR"
                    Case "CY"

                End Select

                ' Both collections are passed empty. The list comes back as a DataSet and is
                ' returned as plain XML, not as the status array.
                ds = ObjTHEMEPROCBS.FnRtnListItem(strUnqID, strPurpose, InputCollection, retcollection)
                Return objTDll.FnDSToXML(ds)
            Catch
                Throw
            End Try
        End Function
        Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String, Optional ByVal AllowOverride As Boolean = False)
            ' The XML is unpacked and repacked without change, so the event is answered with "-1"
            ' and the same data.
            objXMLMsg.FuncGetXMLString(xmlstr, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)
            StrRet(0) = "-1"
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return StrRet
        End Function
        Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
            Try
                ' Adds a string column to the first table and sets its value on row 0. The table
                ' must already have a row, and adding a column name it already has throws
                ' DuplicateNameException.
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Set this before calling any public method that parses XML, since each of them passes it
        ''' to FuncGetXMLString.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return Me._ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                Me._ScrXmlSchema = Value
            End Set
        End Property

        ''' <summary>
        ''' FnFetchFrmDB forwards this to the business object before key validation.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return Me._ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                Me._ScrXmlCaption = Value
            End Set
        End Property
    End Class
End Namespace
