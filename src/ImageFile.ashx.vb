Option Strict On
Imports System.Web
Imports System.Web.Services
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

#Region "CLASS ImageFile"
Public Class ImageFile
    Implements System.Web.IHttpHandler

#Region "Implement Reusable Handler Varible"

    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Method To Process Request Image"

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim sImageName As String
        Dim imgUploadPath As String
        Dim imgBasePath As String
        ' The requested name is URL-decoded and appended directly to ImgUpPath with no separator
        ' added, so that setting must end with a separator for the file to land inside the folder.
        sImageName = System.Web.HttpUtility.UrlDecode(context.Request.Params("imageName").ToString)
        imgBasePath = System.Configuration.ConfigurationSettings.AppSettings.Get("ImgUpPath")
        imgUploadPath = imgBasePath & sImageName
        ' Any name that resolves outside the base folder gets a 404 and no file content.
        If Not IsInsideFolder(imgBasePath, imgUploadPath) Then
            context.Response.StatusCode = 404
            context.Response.End()
            Return
        End If
        context.Response.WriteFile(imgUploadPath)
        context.Response.Flush()
        context.Response.End()

    End Sub

    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal filePath As String) As Boolean
        ' An empty or missing setting falls back to the current directory as the root.
        Dim root As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        ' Ending the root with exactly one separator stops C:\imgs\a.png from matching a base of
        ' C:\img, and since GetFullPath collapses .. segments, ..\web.config under C:\img resolves
        ' to C:\web.config and fails the prefix test.
        root = root.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(filePath)
        Return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

End Class
#End Region
