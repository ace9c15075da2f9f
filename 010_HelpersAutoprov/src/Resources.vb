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
        Using stream As Stream = executingAssembly.GetManifestResourceStream(resourcePath)
            Using img As System.Drawing.Image = System.Drawing.Image.FromStream(stream)
                ' Whatever the source format, the image is encoded as GIF.
                img.Save(context.Response.OutputStream, ImageFormat.Gif)
            End Using
        End Using

    End Sub
End Class
