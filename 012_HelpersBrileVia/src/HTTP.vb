Imports System.Web
Imports System.Web.HttpContext
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' Shared helpers for an ASP.NET page: they write text, files and resized images back to the
''' current HttpResponse, and they fetch or post data to remote URLs with HttpWebRequest or
''' WebClient. The response writers use different ways to end a request: ResponseWrite calls
''' Response.End, ResponseBYTE flushes and closes the response, and ResponseString calls
''' CompleteRequest. Every overload of ResponseBYTE ends in the five-argument version, which uses
''' GetResponseTypeString to turn a ResponseType value and a file name into a MIME string. The
''' remote-call methods report failure through a ByRef status or error argument, an empty string or
''' Nothing rather than throwing, except where noted.
''' </summary>
Public Class HTTP

	''' <summary>
	''' Member names encode MIME strings: GetResponseTypeString turns "___" into "+", "__" into "-"
	''' and "_" into "/". PDF, ZIP, Compression, download, attachment and Attachement are aliases
	''' that are mapped to a real type before conversion.
	''' </summary>
	Public Enum ResponseType
		Application_APR
		Application_PDF
		Application_Octet__Stream
		Application_XML
		Application_ZIP
		Image_BMP
		Image_GIF
		Image_JPEG
		Image_IEF
		Image_PNG
		Image_TIFF
		Image_SVG___XML
		Image_X_ICON
		Text_CSS
		Text_HTML
		Text_Plain
		Text_Richtext
		Text_RTF
		PDF
		ZIP
		Compression
		download
		attachment
		Attachement
	End Enum

	Shared Function GetPhysicalApplicationPath() As String
		Dim req As HttpRequest = Current.Request
		Return req.PhysicalApplicationPath
	End Function


	''' <summary>
	''' Response.End stops the rest of the request, so the caller's code after this call does not
	''' run.
	''' </summary>
	Shared Sub ResponseWrite(sb As StringBuilder)
		Dim resp As HttpResponse = Current.Response
		resp.Clear()
		resp.Write(sb)
		resp.End()
	End Sub

	Shared Sub ResponseWrite(inString As String)
		Dim resp As HttpResponse = Current.Response
		resp.Clear()
		resp.Write(inString)
		resp.End()
	End Sub

	Private Shared Function GetResponseTypeString(respType As ResponseType, fileName As String) As String
		Select Case respType
			' Aliases are resolved first, so a caller passing PDF gets the same result as
			' Application_PDF.
			Case ResponseType.PDF : respType = ResponseType.Application_PDF
			Case ResponseType.ZIP, ResponseType.Compression : respType = ResponseType.Application_ZIP
			Case ResponseType.download, ResponseType.attachment, ResponseType.Attachement : respType = ResponseType.Application_Octet__Stream
		End Select
		' The file extension is consulted only when the type resolved to octet-stream. An explicit
		' type such as Image_PNG is therefore never overridden by the file name. A Nothing
		' fileName compares equal to "" in VB, so it skips this block.
		If respType = ResponseType.Application_Octet__Stream AndAlso fileName > "" AndAlso fileName.IndexOf(".") > -1 Then
			' Only the text after the last dot counts, e.g. "report.v2.PDF" gives "pdf". An
			' unknown extension leaves the octet-stream type unchanged.
			Dim fileExt = fileName.ToLower.Substring(fileName.LastIndexOf(".") + 1)
			Select Case fileExt
				Case "apr" : respType = ResponseType.Application_APR
				Case "pdf" : respType = ResponseType.Application_PDF
				Case "xml" : respType = ResponseType.Application_XML
				Case "zip" : respType = ResponseType.Application_ZIP
				Case "bmp" : respType = ResponseType.Image_BMP
				Case "gif" : respType = ResponseType.Image_GIF
				Case "ief" : respType = ResponseType.Image_IEF
				Case "jpg", "jpeg" : respType = ResponseType.Image_JPEG
				Case "png" : respType = ResponseType.Image_PNG
				Case "svg" : respType = ResponseType.Image_SVG___XML
				Case "tif", "tiff" : respType = ResponseType.Image_TIFF
				Case "ico" : respType = ResponseType.Image_X_ICON
				Case "css" : respType = ResponseType.Text_CSS
				Case "htm", "html" : respType = ResponseType.Text_HTML
				' "txt" maps to Text_Richtext, which produces "Text/Richtext", not Text_Plain.
				Case "txt" : respType = ResponseType.Text_Richtext
				Case "rtf" : respType = ResponseType.Text_RTF
			End Select
		End If
		Dim respTypeName = [Enum].GetName(GetType(ResponseType), respType)
		' The order of the replacements matters. "Image_SVG___XML" becomes "Image_SVG+XML" and
		' then "Image/SVG+XML". If "__" were replaced first, the triple underscore would turn into
		' "-_" and then "-/".
		respTypeName = Replace(respTypeName, "___", "+")
		respTypeName = Replace(respTypeName, "__", "-")
		respTypeName = Replace(respTypeName, "_", "/")
		Return respTypeName
	End Function

	Shared Sub ResponseBYTE(str As String, fileName As String, contentType As ResponseType, appendBOM As Boolean)
		Dim byts() As Byte = System.Text.Encoding.UTF8.GetBytes(str)
		ResponseBYTE(byts, fileName, contentType, appendBOM)
	End Sub

	Shared Sub ResponseBYTE(sb As StringBuilder, fileName As String, contentType As ResponseType, appendBOM As Boolean)
		Dim byts() As Byte = System.Text.Encoding.UTF8.GetBytes(sb.ToString)
		ResponseBYTE(byts, fileName, contentType, appendBOM)
	End Sub

	''' <summary>
	''' Shortcut that always sends the file as an attachment rather than inline.
	''' </summary>
	Shared Sub ResponseBYTE(buff() As Byte, fileName As String, contentType As ResponseType, appendBOM As Boolean)
		ResponseBYTE(buff, fileName, contentType, appendBOM, False)
	End Sub


	Shared Sub ResponseBYTE(buff() As Byte, fileName As String, contentType As ResponseType, appendBOM As Boolean, displayOnBrowser As Boolean)
		Dim respTypeString As String
		Dim byteBuffer As Byte() = Nothing
		' The three bytes EF BB BF are the UTF-8 byte order mark. They are added only when the
		' buffer is non-empty and does not already start with them, so a second call never doubles
		' the mark.
		If appendBOM AndAlso buff IsNot Nothing AndAlso buff.Length > 0 Then
			Dim bom(2) As Byte
			bom(0) = Convert.ToByte(Chr(&HEF))
			bom(1) = Convert.ToByte(Chr(&HBB))
			bom(2) = Convert.ToByte(Chr(&HBF))
			' OrElse short-circuits, so a buffer shorter than three bytes gets the mark without
			' indexing past its end.
			If buff.Length < bom.Length OrElse Not (buff(0) = bom(0) And buff(1) = bom(1) And buff(2) = bom(2)) Then
				Array.Resize(byteBuffer, bom.Length + buff.Length)
				Array.Copy(bom, 0, byteBuffer, 0, bom.Length)
				Array.Copy(buff, 0, byteBuffer, bom.Length, buff.Length)
			Else
				byteBuffer = buff
			End If
		Else
			byteBuffer = buff
		End If

		respTypeString = GetResponseTypeString(contentType, fileName)

		Dim resp = Current.Response
		With resp
			' Output is turned off before Clear, so later writes go straight to the client.
			.Buffer = False
			.Clear()
			.Expires = 0
			.ContentType = respTypeString
			.Charset = "utf-8"
			.AddHeader("content-type", respTypeString)
			.AddHeader("expires", "0")
			.AddHeader("cache-control", "no-store, no-cache")
			.AddHeader("content-description", "File Transfer")
			.AddHeader("content-transfer-encoding", "binary")
			' "inline" asks the browser to show the content and "attachment" asks it to save it.
			' The file name is appended as given, without quoting.
			If displayOnBrowser Then
				.AddHeader("content-disposition", "inline; filename=" & fileName)
			Else
				.AddHeader("content-disposition", "attachment; filename=" & fileName)
			End If

			Dim length As Integer = 0
			' An empty or Nothing buffer still sends the headers, but with no content-length and
			' no body.
			If byteBuffer IsNot Nothing AndAlso byteBuffer.Length > 0 Then
				length = byteBuffer.Length
				.AddHeader("content-length", length.ToString)
				.BinaryWrite(byteBuffer)
			End If
			.Flush()
			' Close ends the connection, so nothing more can be written to this response.
			.Close()
		End With
	End Sub

	Shared Sub ResponseString(content As String)
		Dim resp = Current.Response
		With resp
			.Clear()
			.Cache.SetCacheability(HttpCacheability.NoCache)
			.Write(content)
			.Flush()
			' CompleteRequest skips the rest of the pipeline without the thread abort that
			' Response.End raises.
			Current.ApplicationInstance.CompleteRequest()
		End With
	End Sub


	Shared Sub ResponseFile(ByRef err As String, filePath As String, Optional responseFileName As String = "")
		' When no name is given, the text after the last backslash is used, e.g. "C:\docs\a.pdf"
		' gives "a.pdf". With octet-stream, that extension then selects Application/PDF.
		If responseFileName = "" And filePath > "" Then
			If filePath.IndexOf("\") > -1 Then
				responseFileName = filePath.Substring(filePath.LastIndexOf("\") + 1)
			Else
				responseFileName = filePath
			End If
		End If
		Dim byteArray = InOut.FileToByteArray(err, filePath)
		' A missing or empty file sends nothing, and the response is left untouched.
		If byteArray IsNot Nothing AndAlso byteArray.Length > 0 Then
			ResponseBYTE(byteArray, responseFileName, ResponseType.Application_Octet__Stream, False)
		End If
	End Sub

	Public Shared Function ReadFromURL(ByRef statusCode As HttpStatusCode, requestUriString As String, timeout As Integer) As String
		Return ReadFromURL(statusCode, requestUriString, "", "", "", timeout)
	End Function

	Public Shared Function ReadFromURL(ByRef statusCode As HttpStatusCode, requestUriString As String, username As String, password As String, domain As String, timeout As Integer) As String
		Dim ret = ""
		Dim req = HttpWebRequest.Create(requestUriString)
		req.Method = "GET"
		' timeout is in seconds. Zero or less keeps the request's default.
		If timeout > 0 Then req.Timeout = 1000 * timeout
		' Credentials are set when the username and password joined together are non-empty, so a
		' password alone is enough.
		If username & password > "" Then req.Credentials = New NetworkCredential(username, password, domain)
		Try
			Dim resp = req.GetResponse()
			Dim strmReader = New StreamReader(resp.GetResponseStream())
			ret = strmReader.ReadToEnd()
			strmReader.Close()
			' GetResponse throws on a non-success status, so reaching this line means success.
			statusCode = HttpStatusCode.OK
		Catch ex As WebException
			Try
				' Errors with no HTTP response, such as a DNS failure or a timeout, leave
				' ex.Response as Nothing. Reading StatusCode then throws, and NotFound is reported
				' instead. In every failure the method returns "".
				Dim wResp As HttpWebResponse = ex.Response
				statusCode = wResp.StatusCode
			Catch ex1 As Exception
				statusCode = HttpStatusCode.NotFound
			End Try
		End Try
		Return ret
	End Function

	''' <summary>
	''' Returns the open response stream, which the caller must read and close. Any failure returns
	''' Nothing.
	''' </summary>
	Public Shared Function ReadStream(requestUriString As String, username As String, password As String, domain As String) As Stream
		Dim ret As Stream = Nothing
		Dim req = HttpWebRequest.Create(requestUriString)
		req.Method = "GET"
		If username & password > "" Then req.Credentials = New NetworkCredential(username, password, domain)
		Try
			Dim resp = req.GetResponse()
			ret = resp.GetResponseStream()
		Catch ex As Exception

		End Try
		Return ret
	End Function

	Public Shared Function ReadStream(requestInputStream As Stream) As String
		Dim strmReader = New StreamReader(requestInputStream)
		Dim ret = strmReader.ReadToEnd()
		strmReader.Close()
		' The whole body is URL-decoded, so "+" becomes a space and "%xx" sequences become
		' characters.
		Return HttpUtility.UrlDecode(ret)
	End Function

	Public Shared Sub PostBytes(remoteURL As String, bytes() As Byte, ByRef statusDesc As String)
		Dim httpWRequest As HttpWebRequest = WebRequest.Create(remoteURL)
		httpWRequest.Method = "POST"
		' An empty file name keeps the octet-stream type, giving "Application/Octet-Stream".
		httpWRequest.ContentType = GetResponseTypeString(ResponseType.Application_Octet__Stream, "")
		httpWRequest.ContentLength = bytes.Length
		Dim requestStrm = httpWRequest.GetRequestStream()
		requestStrm.Write(bytes, 0, bytes.Length)
		Try
			Dim httpWResponse As HttpWebResponse = httpWRequest.GetResponse()
			' On 200 the status text is returned. Otherwise the numeric code is converted to a
			' string. If GetResponse throws, the exception is discarded and statusDesc keeps its
			' old value.
			statusDesc = IIf(httpWResponse.StatusCode = HttpStatusCode.OK, httpWResponse.StatusDescription, httpWResponse.StatusCode)
			httpWResponse.Close()
		Catch ex As Exception
		Finally
			requestStrm.Flush()
			requestStrm.Close()
		End Try
	End Sub

	Public Shared Sub RequestPostFromURL(postURL As String, postData() As Byte, timeout As Integer, ByRef responseData() As Byte, ByRef err As String)
		Dim wr As HttpWebRequest = WebRequest.Create(postURL)
		wr.Method = "POST"
		wr.ContentType = "Application/Octet-Stream"
		wr.ContentLength = postData.Length
		wr.Timeout = 1000 * timeout
		wr.ReadWriteTimeout = 1000 * timeout
		' The body is written and the request stream closed before GetResponse is called.
		Dim rs = wr.GetRequestStream()
		rs.Write(postData, 0, postData.Length)
		rs.Flush()
		rs.Close()
		Try
			Dim resp As HttpWebResponse = wr.GetResponse()
			' responseData is set only on a 200 response. err is set only for a WebException, so
			' other exceptions propagate to the caller.
			If resp IsNot Nothing AndAlso resp.StatusCode = HttpStatusCode.OK Then
				responseData = InOut.StreamToByteArray(resp.GetResponseStream, resp.ContentLength)
				resp.Close()
			End If
		Catch ex As WebException
			err = ex.Message
		End Try
	End Sub


	Shared Function RequestBytes(uri As String, username As String, password As String, domain As String, timeout As Integer, ByRef contentType As String) As Byte()
		Dim req = HttpWebRequest.Create(uri)
		req.Method = "GET"
		If timeout > 0 Then req.Timeout = 1000 * timeout
		If username & password > "" Then req.Credentials = New NetworkCredential(username, password, domain)
		Dim ret() As Byte = Nothing
		Try
			' Using disposes the response even if reading its stream fails. contentType is set
			' only when a response arrives. Any failure returns Nothing.
			Using resp = req.GetResponse
				contentType = resp.ContentType
				ret = InOut.StreamToByteArray(resp.GetResponseStream, resp.ContentLength)
			End Using
		Catch ex As WebException
			' The error response is closed so its connection is released.
			If ex.Response IsNot Nothing Then ex.Response.Close()
		Catch ex As Exception

		End Try
		Return ret
	End Function

	Public Shared Function DownloadFromURL(RequestUriString As String, SavePath As String) As Boolean
		Dim ret = ""
		Dim req = WebRequest.Create(RequestUriString)
		Dim resp = req.GetResponse()
		Dim strmReader = New BinaryReader(resp.GetResponseStream())
		Dim fstr = New FileStream(SavePath, FileMode.Create, FileAccess.ReadWrite)
		Dim bwf = New BinaryWriter(fstr)
		Dim ret1 As Boolean
		Try
			' Bytes are copied one at a time until ReadByte throws EndOfStreamException. That
			' exception is the only path that returns True. Any other exception propagates without
			' closing the reader or the file.
			Do While True
				bwf.Write(strmReader.ReadByte)
			Loop
		Catch ex As EndOfStreamException
			ret1 = True
		End Try
		bwf.Close()
		bwf = Nothing
		fstr.Close()
		fstr = Nothing
		strmReader.Close()
		strmReader = Nothing
		resp.Close()
		resp = Nothing
		req = Nothing
		Return ret1
	End Function

	Public Shared Function DownloadFromURL(RequestUriString As String) As Byte()
		Dim fromUrl = New WebClient()
		Dim ret() As Byte = Nothing
		Try
			Dim mstr = New MemoryStream(fromUrl.DownloadData(RequestUriString))
			' The data is copied into a new array of the downloaded length. Any failure returns
			' Nothing, and the WebClient is disposed in both cases.
			Dim temp(CInt(mstr.Length) - 1) As Byte
			mstr.Read(temp, 0, mstr.Length)
			mstr.Dispose()
			ret = temp
		Catch ex As Exception

		Finally
			fromUrl.Dispose()
		End Try
		Return ret
	End Function

	''' <summary>
	''' Same byte-by-byte copy as DownloadFromURL, but it sets GET explicitly on an HttpWebRequest.
	''' </summary>
	Public Shared Function SaveHTML(URL As String, SavePath As String) As Boolean
		Dim ret = ""
		Dim req = HttpWebRequest.Create(URL)
		req.Method = "GET"
		Dim resp = req.GetResponse()
		Dim strmReader = New BinaryReader(resp.GetResponseStream())
		Dim fstr = New FileStream(SavePath, FileMode.Create, FileAccess.ReadWrite)
		Dim bwf = New BinaryWriter(fstr)
		Dim ret1 As Boolean
		Try
			Do While True
				bwf.Write(strmReader.ReadByte)
			Loop
		Catch ex As EndOfStreamException
			ret1 = True
		End Try
		bwf.Close()
		bwf = Nothing
		fstr.Close()
		fstr = Nothing
		strmReader.Close()
		strmReader = Nothing
		resp.Close()
		resp = Nothing
		req = Nothing
		Return ret1
	End Function

	Public Shared Sub RequestImage(imageURL As String, maxImageWidth As Integer, maxImageHeight As Integer, maintainRatio As Boolean)

		Dim hwrq = CType(HttpWebRequest.Create(imageURL), HttpWebRequest)
		If hwrq Is Nothing Then Exit Sub
		hwrq.Method = "GET"
		Dim resp As HttpWebResponse = Nothing
		Try
			resp = hwrq.GetResponse()
		Catch
		End Try
		' A failed request or an unknown length (-1) ends the method without writing any response.
		If resp Is Nothing OrElse resp.ContentLength < 0 Then Exit Sub
		Dim strm As Stream = resp.GetResponseStream()
		Dim bmpAsChart As Bitmap = Image.FromStream(strm)
		Dim bmp As Bitmap = Nothing
		Dim newImageWidth = maxImageWidth
		Dim newImageHeight = maxImageHeight
		' The image is fitted inside the maximum box. For 800x400 with a 200x150 maximum, the
		' width is 200 and the height is Int(400*200/800)=100. For 400x300 with a 100x50 maximum,
		' the height would first be 75, so the width becomes Int(100*50/75)=66 and the height 50.
		' Without maintainRatio the image is stretched to exactly the maximum size.
		If maintainRatio Then
			If bmpAsChart.Width > bmpAsChart.Height Then
				newImageWidth = maxImageWidth
				newImageHeight = Int(bmpAsChart.Height * (maxImageWidth / bmpAsChart.Width))
				If newImageHeight > maxImageHeight Then
					newImageWidth = Int(newImageWidth * (maxImageHeight / newImageHeight))
					newImageHeight = maxImageHeight
				End If
			Else
				newImageHeight = maxImageHeight
				newImageWidth = Int(bmpAsChart.Width * (maxImageHeight / bmpAsChart.Height))
				If newImageWidth > maxImageWidth Then
					newImageHeight = Int(newImageHeight * (maxImageWidth / newImageWidth))
					newImageWidth = maxImageWidth
				End If
			End If
		End If
		bmp = New Bitmap(newImageWidth, newImageHeight)
		Dim gr = Graphics.FromImage(bmp)
		gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
		' A white fill behind the image means transparent areas come out white, including in JPEG
		' output.
		gr.FillRectangle(Brushes.White, 0, 0, newImageWidth, newImageHeight)
		gr.DrawImage(bmpAsChart, 0, 0, newImageWidth, newImageHeight)
		bmpAsChart.Dispose()
		gr.Dispose()
		resp.Close()
		' The output format comes from the URL's extension, and unlisted extensions fall back to
		' JPEG.
		Dim imageMIMEType = "image/jpeg"
		Dim imgFormat = ImageFormat.Jpeg
		Dim fileExt = imageURL.ToLower.Substring(imageURL.LastIndexOf("."))
		Select Case fileExt
			Case ".bmp" : imageMIMEType = "image/bmp" : imgFormat = ImageFormat.Bmp
			Case ".gif" : imageMIMEType = "image/gif" : imgFormat = ImageFormat.Gif
			Case ".ico" : imageMIMEType = "image/x-icon" : imgFormat = ImageFormat.Icon
			Case ".jpg", ".jpe", ".jpeg" : imageMIMEType = "image/jpeg" : imgFormat = ImageFormat.Jpeg
			Case ".png" : imageMIMEType = "image/png" : imgFormat = ImageFormat.Png
			Case ".tif", ".tiff" : imageMIMEType = "image/tiff" : imgFormat = ImageFormat.Tiff
		End Select
		Dim resp1 As HttpResponse = Current.Response
		resp1.ContentType = imageMIMEType
		If fileExt = ".png" Then
			' PNG is first encoded into a MemoryStream and then copied out. The GDI+ PNG encoder
			' needs a seekable stream, which the response output stream is not.
			Dim imageStream = New MemoryStream()
			bmp.Save(imageStream, ImageFormat.Png)
			imageStream.WriteTo(resp1.OutputStream)
		Else
			bmp.Save(resp1.OutputStream, imgFormat)
		End If
		bmp.Dispose()
	End Sub

	Public Shared Function GetLocalHostAddress() As String
		Dim ipHE As System.Net.IPHostEntry
		Dim ret = "localhost"
		' SERVER_NAME is resolved, then its canonical host name is resolved again. The loop keeps
		' the last IPv4 address in the list, or "localhost" if there is none.
		Dim hostName = Current.Request.ServerVariables("SERVER_NAME")
		ipHE = Dns.GetHostEntry(hostName)
		hostName = ipHE.HostName
		ipHE = Dns.GetHostEntry(hostName)
		Dim ipA As System.Net.IPAddress
		For Each ipA In ipHE.AddressList
			If ipA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
				ret = ipA.ToString()
			End If
		Next
		Return ret
	End Function

	Public Shared Sub GetQueryString(ByRef query As String, itemToRemove As String)
		' Strips the leading "?" and keeps every non-empty pair, each with a leading "&". Pairs
		' whose lowercased text starts with itemToRemove are dropped, so itemToRemove must be
		' lowercase to match. For example, "?a=1&page=2&b=3" with "page" gives "&a=1&b=3".
		If query > "" AndAlso query.StartsWith("?") Then
			query = query.Substring(1)
		End If
		Dim sb = New StringBuilder()
		Dim arr = Split(query, "&")
		Dim item As String
		For Each item In arr
			If item > "" AndAlso Not item.ToLower.StartsWith(itemToRemove) Then sb.AppendFormat("&{0}", item)
		Next
		query = sb.ToString
	End Sub

	Public Shared Function Replace_HTTP_HOST(url As String) As String
		Dim req = Current.Request
		Dim pDNS = req.ServerVariables("HTTP_X_FORWARDED_HOST")
		If pDNS > "" Then
			Dim host = req.ServerVariables("HTTP_HOST")
			url = Replace(url, host, pDNS)
		End If
		Return url
	End Function


	Shared Function GetServerVariables() As String
		Dim req = Current.Request
		Dim sb = New StringBuilder()
		sb.Append("<table><caption><strong>Server Variables Collection</strong></caption>")
		Dim item As Object
		For Each item In req.ServerVariables
			Dim it As String = item
			' Names and values are HTML-encoded, so server values cannot inject markup into the
			' table.
			sb.AppendFormat("<tr><td><b>{0}</b></td><td>{1}</td></tr>", HttpUtility.HtmlEncode(it), HttpUtility.HtmlEncode(req.ServerVariables(it).ToString))
		Next
		sb.Append("</table>")
		Return sb.ToString()
	End Function

End Class
