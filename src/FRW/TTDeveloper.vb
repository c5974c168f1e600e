Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.WELNONOFRW.FRW.TTDeveloper
    ''' <summary>
    ''' Moves data between DataSets and their XML text, and reads the program's message and caption
    ''' texts.
    ''' </summary>
    Public Class StrManip
        Private Shared ReadOnly Resources As New ResourceManager("WELNONO.Messages", GetType(StrManip).Assembly)

        ''' <summary>
        ''' Reads a DataSet from its XML; strSchema, when given, is read first as the XML schema.
        ''' </summary>
        Public Function FnXMLToDS(ByVal strBsnsXML As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If strSchema <> "" Then ds.ReadXmlSchema(New StringReader(strSchema))
            If strBsnsXML <> "" Then ds.ReadXml(New StringReader(strBsnsXML))
            Return ds
        End Function

        ''' <summary>
        ''' The stored form of a password: its SHA-256 digest in lower-case hex. It cannot be turned
        ''' back into the password.
        ''' </summary>
        Public Function Encrypt(ByVal Password As String) As String
            Dim strResult As String = ""
            For Each b As Byte In SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(Password))
                strResult &= b.ToString("x2")
            Next
            Return strResult
        End Function

        ''' <summary>
        ''' The XML of a copy of ds in which every column is written as an attribute.
        ''' </summary>
        Public Function FnXMLInAttrFrmt(ByVal DsFas As DataSet) As String
            Dim ds As DataSet = DsFas.Copy()
            For Each dt As DataTable In ds.Tables
                For Each col As DataColumn In dt.Columns
                    col.ColumnMapping = MappingType.Attribute
                Next
            Next
            Return ds.GetXml()
        End Function

        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

        ''' <summary>
        ''' The text of a message (strPurpose "MSG") or caption ("CAPTION") in the language strlang,
        ''' or Nothing when there is none.
        ''' </summary>
        Public Function FNReadResource(ByVal strCode As String, ByVal strlang As String, ByVal strPurpose As String) As String
            Return Resources.GetString(strPurpose & "_" & strCode, New CultureInfo(strlang))
        End Function
    End Class

    ''' <summary>
    ''' Makes free text (a narration) safe to carry inside the XML that the postings build: the
    ''' characters that XML reserves are written as entities. Nothing or DBNull gives "".
    ''' </summary>
    Public Class Encoder
        Public Function Encode(ByVal strText As Object) As Object
            If strText Is Nothing OrElse IsDBNull(strText) Then Return ""
            Return System.Security.SecurityElement.Escape(CStr(strText))
        End Function
    End Class
End Namespace
