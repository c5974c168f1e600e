Imports System.Xml

Namespace Global.WELNONOFRW.FRW.TTXMLMessage
    ''' <summary>
    ''' Builds the program's message XML: under the root ERRMSG, one element per message, named by
    ''' its type (PROCESS, Validation, Error, ...), holding MSGID, MSGVALUE and MSGCTRL.
    ''' </summary>
    Public Class clsXMLMessage
        Public Function FuncAppendMessage(ByVal StrErrMsg As String, ByVal ErrorCode As String, ByVal strMsgType As String, ByVal strMsgValue As String, Optional ByVal strCtrlID As String = "") As String
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(StrErrMsg)
            Dim xeMsg As XmlElement = xmlDoc.DocumentElement.AppendChild(xmlDoc.CreateElement(strMsgType))
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGID")).InnerText = ErrorCode
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGVALUE")).InnerText = strMsgValue
            xeMsg.AppendChild(xmlDoc.CreateElement("MSGCTRL")).InnerText = strCtrlID
            Return xmlDoc.OuterXml
        End Function

        ''' <summary>
        ''' The text of the message strMsgID in strLang, with its {0}, {1} and {2} filled by the three
        ''' values that follow.
        ''' </summary>
        Public Function FnGetMsg(ByVal strMsgID As String, ByVal strLang As String, ByVal strVal1 As String, ByVal strVal2 As String, ByVal strVal3 As String) As String
            Return String.Format(New TTDeveloper.StrManip().FNReadResource(strMsgID, strLang, "MSG"), strVal1, strVal2, strVal3)
        End Function
    End Class
End Namespace
