Imports System.Web
Imports System.Reflection
Imports System.Drawing.Imaging
Imports System.IO

Public Class Resources

    ' Loads the image embedded in the project.
    Public Shared Sub WriteGifImageToResponse(ByVal context As System.Web.HttpContext, ByVal resourcePath As String)

        Dim response As HttpResponse = context.Response
        Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' resourcePath must be the full manifest resource name. If it does not match, the stream
        ' is Nothing and FromStream throws.
        Dim stream As Stream = executingAssembly.GetManifestResourceStream(resourcePath)
        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(stream)
        ' Whatever the source format, the image is re-encoded as JPEG.
        img.Save(context.Response.OutputStream, ImageFormat.Jpeg)

    End Sub
End Class
