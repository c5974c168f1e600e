Imports System.IO
Imports System.Xml

Namespace Global.WELNONOFRW.FRW.TTXMLMessage
    ''' <summary>
    ''' Builds the program's message XML: under the root ERRMSG, one element per message, named by
    ''' its type (PROCESS, Validation, Error, ...), holding MSGID, MSGVALUE and MSGCTRL.
    ''' </summary>
    Public Class clsXMLMessage
        Public Function FuncAppendMessage(ByVal StrErrMsg As String, ByVal ErrorCode As String, ByVal strMsgType As String, ByVal strMsgValue As String, Optional ByVal strCtrlID As String = "") As String
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(If(StrErrMsg = "", "<ERRMSG></ERRMSG>", StrErrMsg))
            Dim xeMsg As XmlElement = xmlDoc.DocumentElement.AppendChild(xmlDoc.CreateElement(strMsgType))
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGID")).InnerText = ErrorCode
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGVALUE")).InnerText = strMsgValue
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGCTRL")).InnerText = strCtrlID
            Return xmlDoc.OuterXml
        End Function
        ''' <summary>
        ''' The screen XML that the page, OM, BL and DAL hand on to each other: under SCRXML, the
        ''' entity variables (ENTITY, one element per variable: its NAME and INNERTEXT), the screen's
        ''' DataSet with its schema (DATA) and the messages (ERRMSG).
        ''' </summary>
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal ds As DataSet, ByVal strerrmsg As String) As String
            Dim xmlDoc As New XmlDocument
            Dim xeRoot As XmlElement = xmlDoc.AppendChild(xmlDoc.CreateElement("SCRXML"))
            Dim xeEnt As XmlElement = xeRoot.AppendChild(xmlDoc.CreateElement("ENTITY"))
            If ColnEntVar IsNot Nothing Then
                For Each colVar As Collection In ColnEntVar
                    If colVar IsNot Nothing Then
                        xeEnt.AppendChild(xmlDoc.CreateElement(XmlConvert.EncodeLocalName(CStr(colVar("NAME"))))).InnerText = CStr(colVar("INNERTEXT"))
                    End If
                Next
            End If
            Dim xeData As XmlElement = xeRoot.AppendChild(xmlDoc.CreateElement("DATA"))
            If ds IsNot Nothing Then
                Dim sw As New StringWriter
                ds.WriteXml(sw, XmlWriteMode.WriteSchema)
                xeData.InnerXml = sw.ToString()
            End If
            Dim xmlMsg As New XmlDocument
            xmlMsg.LoadXml(If(strerrmsg = "", "<ERRMSG></ERRMSG>", strerrmsg))
            xeRoot.AppendChild(xmlDoc.ImportNode(xmlMsg.DocumentElement, True))
            Return xmlDoc.OuterXml
        End Function

        ''' <summary>
        ''' Reads the screen XML of FuncSetXMLString back: the entity variables as collections of
        ''' NAME and INNERTEXT, the DataSet, and the messages. A DataSet written without its schema
        ''' is read with _ScrXmlSchema when one is given.
        ''' </summary>
        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef ColnEntVar() As Collection, ByRef ds As DataSet, ByRef StrErrMsg As String, ByVal _ScrXmlSchema As String)
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(strXml)
            Dim xnVars As XmlNodeList = xmlDoc.SelectNodes("SCRXML/ENTITY/*")
            ReDim ColnEntVar(xnVars.Count - 1)
            For i As Integer = 0 To xnVars.Count - 1
                ColnEntVar(i) = New Collection
                ColnEntVar(i).Add(xnVars(i).InnerText, "INNERTEXT")
                ColnEntVar(i).Add(XmlConvert.DecodeName(xnVars(i).Name), "NAME")
            Next
            ds = FnReadDataSet(xmlDoc, _ScrXmlSchema)
            Dim xnMsg As XmlNode = xmlDoc.SelectSingleNode("SCRXML/ERRMSG")
            StrErrMsg = If(xnMsg Is Nothing, "<ERRMSG></ERRMSG>", xnMsg.OuterXml)
        End Sub

        ''' <summary>
        ''' Reads the screen XML with its entity variables as the one row of a table ENTITY in ObjDS
        ''' (a column per variable), and the screen's DataSet in ObjDS1.
        ''' </summary>
        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef ObjDS As DataSet, ByRef ObjDS1 As DataSet, ByRef _CControl As String)
            Dim ColnEntVar() As Collection = Nothing
            FuncGetXMLString(strXml, ColnEntVar, ObjDS1, _CControl, "")
            Dim dtEnt As New DataTable("ENTITY")
            Dim drEnt As DataRow = dtEnt.NewRow()
            For Each colVar As Collection In ColnEntVar
                If Not dtEnt.Columns.Contains(colVar("NAME")) Then
                    dtEnt.Columns.Add(colVar("NAME"), GetType(String))
                    drEnt(colVar("NAME")) = colVar("INNERTEXT")
                End If
            Next
            dtEnt.Rows.Add(drEnt)
            If ObjDS Is Nothing Then ObjDS = New DataSet
            ObjDS.Tables.Add(dtEnt)
        End Sub

        Private Function FnReadDataSet(ByVal xmlDoc As XmlDocument, ByVal strSchema As String) As DataSet
            Dim ds As New DataSet
            Dim xnData As XmlNode = xmlDoc.SelectSingleNode("SCRXML/DATA/*")
            If xnData Is Nothing Then Return ds
            Dim nsMgr As New XmlNamespaceManager(xmlDoc.NameTable)
            nsMgr.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema")
            If xnData.SelectSingleNode("xs:schema", nsMgr) IsNot Nothing Then
                ds.ReadXml(New StringReader(xnData.OuterXml), XmlReadMode.ReadSchema)
            ElseIf strSchema <> "" Then
                ds.ReadXmlSchema(New StringReader(strSchema))
                ds.ReadXml(New StringReader(xnData.OuterXml), XmlReadMode.IgnoreSchema)
            Else
                ds.ReadXml(New StringReader(xnData.OuterXml), XmlReadMode.InferSchema)
            End If
            Return ds
        End Function

        ''' <summary>
        ''' The text of the message strMsgID in strLang, with its {0}, {1} and {2} filled by the three
        ''' values that follow.
        ''' </summary>
        Public Function FnGetMsg(ByVal strMsgID As String, ByVal strLang As String, ByVal strVal1 As String, ByVal strVal2 As String, ByVal strVal3 As String) As String
            Return String.Format(New TTDeveloper.StrManip().FNReadResource(strMsgID, strLang, "MSG"), strVal1, strVal2, strVal3)
        End Function

        ''' <summary>
        ''' The caption of the field StrFldNm of the table StrtblNm in the screen's caption XML (an
        ''' element of that name under one of the table's name, or the PageCtlCaption of the field's
        ''' DETAIL/Table entry as the pages build it), or the field name when it has none.
        ''' </summary>
        Public Shared Function FnReadCaption(ByVal _ScrXmlCaption As String, ByVal StrtblNm As String, ByVal StrFldNm As String) As String
            If _ScrXmlCaption <> "" Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(_ScrXmlCaption)
                Dim xnCaption As XmlNode = xmlDoc.SelectSingleNode("//" & StrtblNm & "/" & StrFldNm)
                If xnCaption Is Nothing Then xnCaption = xmlDoc.SelectSingleNode("DETAIL/Table[PageCtlName='" & StrFldNm & "']/PageCtlCaption")
                If xnCaption IsNot Nothing Then Return xnCaption.InnerText
            End If
            Return StrFldNm
        End Function

        ''' <summary>
        ''' The message text with its places {0}, {1}, ... filled by the parameters of StrMsgParam, which
        ''' are separated by "|".
        ''' </summary>
        Public Shared Function FnAssgnMsgParam(ByVal StrMsgParam As String, ByVal strerrmsg1 As String) As String
            Dim strParams() As String = Split(StrMsgParam, "|")
            For i As Integer = 0 To UBound(strParams)
                strerrmsg1 = Replace(strerrmsg1, "{" & i & "}", strParams(i))
            Next
            Return strerrmsg1
        End Function

        ''' <summary>
        ''' The inner XML of the first element named strTag in strXml, so that fragments from
        ''' several documents can be joined under one root; "" when there is no such element.
        ''' </summary>
        Public Shared Function GetTagValue(ByVal strXml As String, ByVal strTag As String) As String
            If strXml Is Nothing OrElse strXml = "" Then Return ""
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(strXml)
            Dim xn As XmlNode = If(xmlDoc.DocumentElement.Name = strTag, xmlDoc.DocumentElement, xmlDoc.DocumentElement.SelectSingleNode("//" & strTag))
            If xn Is Nothing Then Return ""
            Return xn.InnerXml
        End Function
    End Class
End Namespace
