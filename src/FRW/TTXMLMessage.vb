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
    End Class
End Namespace
