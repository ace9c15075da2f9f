' Fetches provisioning parameters from a CWMP auto-configuration server over SOAP and returns them
' as name/value pairs. RequestParams copies its inputs into the shared fields of ACSRequest, then
' runs up to three HTTP POSTs in order. ShakeHands sends an Inform built by Soap and keeps the
' session cookie, CallParams posts with that cookie and reads the parameter rows, and SendStatus
' answers with a status document. Each step records failure in one shared error code instead of
' throwing, and RequestParams turns that code or a server fault into the returned list. Optional
' logging saves each step's XML and a timestamped event log.
Imports System.Xml
Imports System.Net
Imports System.IO
Imports System.Text

Public Class ACS

    ''' <summary>
    ''' Numeric values are written into the Inform as "number name", so BOOTSTRAP is sent as "0
    ''' BOOTSTRAP" and PERIODIC as "2 PERIODIC"; they also select which log flag applies.
    ''' </summary>
    Public Enum EventCodes As Integer
        BOOTSTRAP = 0
        PERIODIC = 2
    End Enum

    ''' <summary>
    ''' Codes are grouped by step (3xx handshake, 5xx parameter call, 7xx status send), and
    ''' RequestParams reports them as "number name", e.g. 331 becomes "331 ShakeHandsCookieFailure".
    ''' </summary>
    Public Enum ErrorCodes As Integer
        NotSet = 0

        ShakeHandsFailed = 301
        ShakeHandsRequestTimeout = 303
        ShakeHandsResponseTimeout = 305
        ShakeHandsStatusCodeNot200 = 311
        ShakeHandsResponseXmlIsCorrupt = 321
        ShakeHandsCookieFailure = 331

        ShakeHandsWebResponseFailure = 351

        CallParamsFailed = 501
        CallParamsTimeout = 503
        CallParamsResponseStreamFailed = 511
        CallParamsResponseXmlIsCorrupt = 521
        CallParamsParameterValueStructNotFound = 531

        SendStatusFailed = 701
        SendStatusRequestTimeout = 703
        SendStatusResponseTimeout = 705

        ''' <summary>
        ''' Set only when the handshake response carries a cwmp Fault element, in which case
        ''' RequestParams returns the server's own code and text instead of this value.
        ''' </summary>
        ResponseFaultCode = 999
    End Enum

    ''' <summary>
    ''' One parameter as returned to callers; RequestParams also reuses it to carry error entries
    ''' named "Error", "FaultCode" and "FaultString".
    ''' </summary>
    Public Structure ACSParam
        Public Name As String
        Public Value As String
        Public Sub New(ByVal _name As String, _
                       ByVal _value As String)
            Me.Name = _name
            Me.Value = _value
        End Sub
    End Structure

    ''' <summary>
    ''' Time is taken when the entry is created, so the saved log shows when each step was reached
    ''' rather than when the file was written.
    ''' </summary>
    Friend Class LogEvent
        Public EventTime As DateTime
        Public EventString As String
        Public Sub New(ByVal _eventString As String)
            Me.EventTime = Now
            Me.EventString = _eventString
        End Sub
    End Class

    ''' <summary>
    ''' Runs handshake, parameter call and status send against ACSServer and returns an ArrayList of
    ''' ACSParam. On success it holds the server's parameters; on a server fault, exactly two
    ''' entries, FaultCode and FaultString; on any other error, one "Error" entry; if the server
    ''' sent no parameters and no error, it is empty. The list is ACSRequest's shared instance, so a
    ''' later call replaces its contents.
    ''' </summary>
    Public Shared Function RequestParams(ByVal ACSServer As String, ByVal schemeGUID As String, ByVal licid As String, ByVal lcid As Integer, ByVal acsUsername As String, ByVal acsPassword As String, ByVal eventCode As EventCodes, _
                                         ByVal logSaveBOOTSTRAP As Boolean, ByVal logSavePERIODIC As Boolean, ByVal logSaveFolder As String) As ArrayList
        Dim ACSfrId As New System.Net.Cookie
        Dim logEvents As New List(Of LogEvent)
        Dim logEnabled As Boolean

        ' The event log is written when either flag is set, regardless of event code, whereas the
        ' per-step XML files need the flag that matches eventCode; with PERIODIC and only
        ' LogSaveBOOTSTRAP set, the text log is saved but no XML files are.
        logEnabled = logSaveBOOTSTRAP Or logSavePERIODIC
        logEvents.Add(New LogEvent("HelpersAutoprov.ACS.RequestParams(). Entering ACS requesting"))

        ' These shared settings must be in place before ShakeHands, which reads the server
        ' address, event code and log options from them.
        ACS.ACSRequest.ACSServer = ACSServer
        ACS.ACSRequest.EventCode = eventCode
        ACS.ACSRequest.LogSaveBOOTSTRAP = logSaveBOOTSTRAP
        ACS.ACSRequest.LogSavePERIODIC = logSavePERIODIC
        ACS.ACSRequest.LogSaveFolder = logSaveFolder

        ' ACSfrId starts as an empty cookie and is passed by reference, so after a successful
        ' handshake it holds the server's JSESSIONID cookie used by the next two requests.
        ACS.ACSRequest.ShakeHands(ACSfrId, logEvents, licid, lcid, schemeGUID, acsUsername, acsPassword)
        logEvents.Add(New LogEvent("HelpersAutoprov.ACS.RequestParams(). ACSRequest.ShakeHands(). DONE!"))
        ' ShakeHands resets the error code first, so NotSet here means the handshake fully
        ' succeeded, including getting a cookie.
        If ACS.ACSRequest.ErrorCode = ACS.ErrorCodes.NotSet Then
            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.RequestParams(). ErrorCodes.NotSet"))
            ACS.ACSRequest.CallParams(ACSfrId)
            ' SendStatus is skipped when no parameters came back, which also covers CallParams
            ' returning early on a zero-length reply.
            If ACS.ACSRequest.Params.Count > 0 Then
                ACS.ACSRequest.SendStatus(ACSfrId)
            End If
        End If

        ' A server fault takes priority over other codes; its list replaces any parameters
        ' gathered so far.
        If ACS.ACSRequest.ErrorCode = ACS.ErrorCodes.ResponseFaultCode Then
            ACS.ACSRequest.Params.Clear()
            ACS.ACSRequest.Params.Add(New ACSParam("FaultCode", ACS.ACSRequest.ACSFaultCode))
            ACS.ACSRequest.Params.Add(New ACSParam("FaultString", ACS.ACSRequest.ACSFaultString))

            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.RequestParams(). ErrorCodes.ResponseFaultCode"))

        ElseIf ACS.ACSRequest.ErrorCode <> ACS.ErrorCodes.NotSet Then
            ACS.ACSRequest.Params.Clear()
            ' GetName gives the member name of the code, e.g. CallParamsTimeout gives "503
            ' CallParamsTimeout".
            ACS.ACSRequest.Params.Add(New ACSParam("Error", String.Format("{0} {1}", CInt(ACS.ACSRequest.ErrorCode), System.Enum.GetName(GetType(ACS.ErrorCodes), ACS.ACSRequest.ErrorCode))))

            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.RequestParams(). ACSRequest.ErrorCode = " & CInt(ACS.ACSRequest.ErrorCode)))
        End If

        If logEnabled Then
            Dim sb As New StringBuilder
            For Each ev As LogEvent In logEvents
                ' Each log line is the event time, a tab, then the event text.
                sb.AppendFormat("{0}{1}{2}", ev.EventTime, vbTab, ev.EventString)
                sb.AppendLine()
            Next
            ' The file name carries a timestamp with second resolution, so each run normally
            ' writes a separate log file in logSaveFolder.
            Dim filename As String = String.Format("{0}\log_events_{1}.txt", logSaveFolder, Helpers.NowToString)
            HelpersBrileVia.InOut.WriteTextData(filename, sb.ToString, "")
        End If

        ' If no step set an error and CallParams found parameters, this is the list it filled.
        Return ACS.ACSRequest.Params
    End Function

    ''' <summary>
    ''' Request settings shared by all three HTTP calls.
    ''' </summary>
    Private Class Consts
        Friend Const RequestMethod = "POST"
        Friend Const RequestContentType = "text/xml;charset=""utf-8"""
        ''' <summary>
        ''' Sent after "Basic " in the Authorization header, and only on the handshake request.
        ''' </summary>
        Friend Const RequestAuthorization = "BASE64_CREDENTIALS_PLACEHOLDER"
        Friend Const SoapAction = "cwmp:Inform"
        Friend Const CoockieName_JSESSIONID = "JSESSIONID"
        ''' <summary>
        ''' Milliseconds, i.e. 60 seconds, used both as the request timeout and as the wait limit in
        ''' GetWebResponse.
        ''' </summary>
        Friend Const RequestTimeout As Integer = 60000
    End Class

    ''' <summary>
    ''' Builds the outgoing SOAP documents; the namespace constants fix the prefixes used in every
    ''' element it creates.
    ''' </summary>
    Private Class Soap

        Friend Const _xmlns_soap_env = "http://schemas.xmlsoap.org/soap/envelope/"
        Friend Const _xmlns_soap_enc = "http://schemas.xmlsoap.org/soap/encoding/"
        Friend Const _xmlns_xsd = "http://www.w3.org/2001/XMLSchema"
        Friend Const _xmlns_xsi = "http://www.w3.org/2001/XMLSchema-instance"
        Friend Const _xmlns_cwmp = "urn:dslforum-org:cwmp-1-0"

        ''' <summary>
        ''' Creates the Envelope as the document's root with the encoding, schema and cwmp prefixes
        ''' declared, plus a Header holding cwmp:ID. Callers add the Body to the returned element,
        ''' after the Header.
        ''' </summary>
        Friend Shared Function BuildSoapEnvelope(ByVal xmlDoc As XmlDocument, ByVal headerID As String) As XmlElement
            Dim xmlEnvelope As XmlElement
            xmlEnvelope = xmlDoc.CreateElement("soap-env", "Envelope", _xmlns_soap_env)
            xmlEnvelope.SetAttribute("xmlns:soap-enc", _xmlns_soap_enc)
            xmlEnvelope.SetAttribute("xmlns:xsd", _xmlns_xsd)
            xmlEnvelope.SetAttribute("xmlns:xsi", _xmlns_xsi)
            xmlEnvelope.SetAttribute("xmlns:cwmp", _xmlns_cwmp)
            xmlDoc.AppendChild(xmlEnvelope)

            Dim xmlHeader As XmlElement
            xmlHeader = xmlDoc.CreateElement("soap-env", "Header", _xmlns_soap_env)

            Dim xmlHeaderId As XmlElement
            xmlHeaderId = xmlDoc.CreateElement("cwmp", "ID", _xmlns_cwmp)
            ' The mustUnderstand attribute is placed in the SOAP envelope namespace, so it is
            ' written with the soap-env prefix.
            xmlHeaderId.SetAttribute("mustUnderstand", _xmlns_soap_env, "1")
            ' The ID is set as markup, not text; the handshake passes "105" and the status reply
            ' passes an empty ID.
            xmlHeaderId.InnerXml = headerID

            xmlHeader.AppendChild(xmlHeaderId)
            xmlEnvelope.AppendChild(xmlHeader)

            Return xmlEnvelope
        End Function

        ''' <summary>
        ''' Builds the Inform document: device identity under DeviceId, one EventStruct for the
        ''' event code, envelope limits and current time, then a parameter list carrying the scheme,
        ''' locale id and the owner credentials twice, once for device and once for line.
        ''' </summary>
        Friend Shared Function BuildShakeHands(ByVal eventCode As EventCodes, ByVal serialNumber As String, ByVal lcid As Integer, ByVal schemeGUID As String, ByVal acsUsername As String, ByVal acsPassword As String) As XmlDocument
            ' Local time without a zone offset, e.g. "...T14:05:09" to the second.
            Dim sDateTime As String = Format(Now, "yyyy-MM-ddTHH:mm:ss")
            Dim sEventCode As String = String.Format("{0} {1}", CInt(eventCode), System.Enum.GetName(GetType(EventCodes), eventCode))

            Dim xmlDoc As New XmlDocument

            Dim xmlEnvelope As XmlElement = BuildSoapEnvelope(xmlDoc, "105")

            Dim xmlBody As XmlElement
            xmlBody = xmlDoc.CreateElement("soap-env", "Body", _xmlns_soap_env)
            xmlEnvelope.AppendChild(xmlBody)

            Dim xmlInform As XmlElement
            xmlInform = xmlDoc.CreateElement("cwmp", "Inform", _xmlns_cwmp)
            xmlBody.AppendChild(xmlInform)

            Dim xmlDeviceId As XmlElement
            xmlDeviceId = xmlDoc.CreateElement("DeviceId")
            Soap.AppendNode(xmlDeviceId, "Manufacturer", "MelvaRex")
            Soap.AppendNode(xmlDeviceId, "OUI", "")
            Soap.AppendNode(xmlDeviceId, "ProductClass", "ninja")
            Soap.AppendNode(xmlDeviceId, "SerialNumber", serialNumber)
            xmlInform.AppendChild(xmlDeviceId)

            Dim xmlEvent As XmlElement
            xmlEvent = xmlDoc.CreateElement("Event")
            ' The arrayType count of 1 matches the single EventStruct appended below.
            xmlEvent.SetAttribute("arrayType", _xmlns_soap_enc, "cwmp:EventStruct[1]")
            Dim xmlEventStruct As XmlElement
            xmlEventStruct = xmlDoc.CreateElement("EventStruct")
            xmlEvent.AppendChild(xmlEventStruct)
            Soap.AppendNode(xmlEventStruct, "EventCode", sEventCode)
            Soap.AppendNode(xmlEventStruct, "CommandKey", "")
            xmlInform.AppendChild(xmlEvent)

            ' MaxEnvelopes and RetryCount are fixed, so each handshake presents itself as a first
            ' attempt.
            Soap.AppendNode(xmlInform, "MaxEnvelopes", "1")
            Soap.AppendNode(xmlInform, "CurrentTime", sDateTime)
            Soap.AppendNode(xmlInform, "RetryCount", "0")

            Dim xmlParameterList As XmlElement
            xmlParameterList = xmlDoc.CreateElement("ParameterList")
            ' The declared size of 7 matches the seven AppendParamValueStruct calls that follow;
            ' adding or removing one means changing this count too.
            xmlParameterList.SetAttribute("arrayType", _xmlns_soap_enc, "cwmp:ParameterValueStruct[7]")
            Soap.AppendParamValueStruct(xmlParameterList, "Device.DeviceInfo.SoftwareVersion", "Ninja Pro (CTI) 4.9.3 Build16906")
            Soap.AppendParamValueStruct(xmlParameterList, "Device.DeviceInfo.SchemeGUID", schemeGUID)
            ' lcid is an Integer passed to a String parameter, so it is converted to its decimal
            ' text.
            Soap.AppendParamValueStruct(xmlParameterList, "Device.DeviceInfo.LCID", lcid)
            Soap.AppendParamValueStruct(xmlParameterList, "Device.DeviceInfo.Owner.Id", acsUsername)
            Soap.AppendParamValueStruct(xmlParameterList, "Device.DeviceInfo.Owner.Password", acsPassword)
            Soap.AppendParamValueStruct(xmlParameterList, "Device.LineInfo.Owner.Id", acsUsername)
            Soap.AppendParamValueStruct(xmlParameterList, "Device.LineInfo.Owner.Password", acsPassword)
            xmlInform.AppendChild(xmlParameterList)

            Return xmlDoc
        End Function

        ''' <summary>
        ''' Builds the reply sent after the parameters are received: a SetParameterValuesResponse
        ''' with Status 1 and an empty header ID.
        ''' </summary>
        Friend Shared Function BuildStatus(ByVal eventCode As EventCodes) As XmlDocument
            Dim xmlDoc As New XmlDocument

            Dim xmlEnvelope As XmlElement = BuildSoapEnvelope(xmlDoc, "")

            Dim xmlBody As XmlElement
            xmlBody = xmlDoc.CreateElement("soap-env", "Body", _xmlns_soap_env)
            xmlEnvelope.AppendChild(xmlBody)

            Dim xmlResponse As XmlElement
            xmlResponse = xmlDoc.CreateElement("cwmp", "SetParameterValuesResponse", _xmlns_cwmp)
            xmlBody.AppendChild(xmlResponse)

            Soap.AppendNode(xmlResponse, "Status", "1")

            Return xmlDoc
        End Function

        ''' <summary>
        ''' Appends a child element in no namespace. The value is parsed as markup through InnerXml,
        ''' so text containing XML characters becomes child nodes rather than being escaped.
        ''' </summary>
        Friend Shared Sub AppendNode(ByVal parentNode As XmlElement, ByVal nodeName As String, ByVal innerXml As String)
            Dim node As XmlElement
            node = parentNode.OwnerDocument.CreateElement(nodeName)
            parentNode.AppendChild(node)
            node.InnerXml = innerXml
            ' Forces an explicit start and end tag even for empty values such as OUI and
            ' CommandKey, instead of a self-closing element.
            node.IsEmpty = False
        End Sub

        ''' <summary>
        ''' Appends one Name/Value pair. Unlike AppendNode, values go through InnerText, so
        ''' characters such as &amp; or &lt; in passwords are escaped; each Value is typed as
        ''' xsd:string through the xsi namespace.
        ''' </summary>
        Private Shared Sub AppendParamValueStruct(ByVal parentNode As XmlElement, ByVal name As String, ByVal value As String)
            Dim paramValueStruct As XmlElement
            paramValueStruct = parentNode.OwnerDocument.CreateElement("ParameterValueStruct")
            parentNode.AppendChild(paramValueStruct)

            Dim node_name As XmlElement
            node_name = parentNode.OwnerDocument.CreateElement("Name")
            paramValueStruct.AppendChild(node_name)
            node_name.InnerText = name

            Dim node_value As XmlElement
            node_value = parentNode.OwnerDocument.CreateElement("Value")
            paramValueStruct.AppendChild(node_value)
            node_value.SetAttribute("type", _xmlns_xsi, "xsd:string")
            node_value.InnerText = value
        End Sub
    End Class

    Private Class Helpers

        ''' <summary>
        ''' Creates a POST request for the server with the shared headers and timeout.
        ''' isInformAction chooses the SOAPAction value, needAuthorization adds Basic credentials,
        ''' and a non-Nothing cookie is attached to carry the session.
        ''' </summary>
        Friend Shared Function CreateWebRequest(ByVal URL As String, ByVal isInformAction As Boolean, ByVal needAuthorization As Boolean, ByVal cookie As Net.Cookie) As HttpWebRequest
            Dim request As HttpWebRequest
            request = WebRequest.Create(URL)
            request.Method = Consts.RequestMethod
            request.ContentType = Consts.RequestContentType
            request.KeepAlive = True
            ' The handshake sends "cwmp:Inform"; the later two requests send an empty SOAPAction
            ' header.
            request.Headers.Add("SOAPAction", IIf(isInformAction, Consts.SoapAction, ""))
            request.Headers.Add("Accept-Language", "en")
            request.Headers.Add("Keep-Alive", "5")
            If needAuthorization Then
                request.Headers.Add("Authorization", String.Format("Basic {0}", Consts.RequestAuthorization))
            End If
            request.Timeout = Consts.RequestTimeout
            ' Each request gets its own container, so the session survives between requests only
            ' through the cookie passed in.
            request.CookieContainer = New CookieContainer
            If cookie IsNot Nothing Then
                request.CookieContainer.Add(cookie)
            End If
            Return request
        End Function

        Friend Shared Function GetWebResponse(ByVal webRequest As HttpWebRequest) As HttpWebResponse
            ' Blocks the calling thread until the response arrives or the request Timeout passes.
            ' Failures, including HTTP error statuses, surface as exceptions from EndGetResponse,
            ' which callers catch.
            Dim wr1 As IAsyncResult = webRequest.BeginGetResponse(Nothing, Nothing)
            If Not wr1.AsyncWaitHandle.WaitOne(webRequest.Timeout, False) Then
                webRequest.Abort()
                Throw New WebException("The operation has timed out", WebExceptionStatus.Timeout)
            End If
            Dim webResponse As HttpWebResponse = webRequest.EndGetResponse(wr1)

            Return webResponse
        End Function

        ''' <summary>
        ''' Timestamp used in log file names, in the yyyyMMdd_HHmmss pattern.
        ''' </summary>
        Friend Shared Function NowToString() As String
            Return Format(Now, "yyyyMMdd_HHmmss")
        End Function

    End Class

    ''' <summary>
    ''' Holds the state of one exchange in Shared fields, so every call to RequestParams reuses and
    ''' overwrites the same settings, error code, fault details and parameter list.
    ''' </summary>
    Private Class ACSRequest

        Private Shared _ACSServer As String
        Private Shared _eventCode As EventCodes
        Private Shared _errorCode As ErrorCodes
        Private Shared _params As ArrayList
        Private Shared _logSaveBOOTSTRAP As Boolean
        Private Shared _logSavePERIODIC As Boolean
        Private Shared _logSaveFolder As String
        Private Shared _acsFaultCode As Integer
        Private Shared _acsFaultString As String

        Friend Shared WriteOnly Property ACSServer() As String
            Set(ByVal value As String)
                _ACSServer = value
            End Set
        End Property

        Friend Shared WriteOnly Property EventCode() As EventCodes
            Set(ByVal value As EventCodes)
                _eventCode = value
            End Set
        End Property

        Friend Shared ReadOnly Property ErrorCode() As ErrorCodes
            Get
                Return _errorCode
            End Get
        End Property

        ''' <summary>
        ''' Created on first read if still Nothing; ShakeHands and CallParams each replace it with a
        ''' new list.
        ''' </summary>
        Friend Shared ReadOnly Property Params() As ArrayList
            Get
                If _params Is Nothing Then
                    _params = New ArrayList
                End If
                Return _params
            End Get
        End Property

        Friend Shared WriteOnly Property LogSaveBOOTSTRAP() As Boolean
            Set(ByVal value As Boolean)
                _logSaveBOOTSTRAP = value
            End Set
        End Property

        Friend Shared WriteOnly Property LogSavePERIODIC() As Boolean
            Set(ByVal value As Boolean)
                _logSavePERIODIC = value
            End Set
        End Property

        Friend Shared WriteOnly Property LogSaveFolder() As String
            Set(ByVal value As String)
                _logSaveFolder = value
            End Set
        End Property

        Friend Shared ReadOnly Property ACSFaultCode() As Integer
            Get
                Return _acsFaultCode
            End Get
        End Property

        Friend Shared ReadOnly Property ACSFaultString() As String
            Get
                Return _acsFaultString
            End Get
        End Property

        ''' <summary>
        ''' Sends the Inform and reads the reply, setting the error code and, on HTTP 200 with a
        ''' JSESSIONID cookie, replacing Cookie with it. It does not throw: a failure writing the
        ''' request is recorded and the response is still attempted, and a later step can overwrite
        ''' the code set by an earlier one.
        ''' </summary>
        Friend Shared Sub ShakeHands(ByRef Cookie As Net.Cookie, ByRef logEvents As List(Of LogEvent), ByVal licid As String, ByVal lcid As Integer, ByVal schemeGUID As String, ByVal acsUsername As String, ByVal acsPassword As String)
            ' Resets all per-exchange state, since the previous run's error, fault and parameters
            ' are still held in the shared fields.
            _errorCode = ErrorCodes.NotSet
            _acsFaultCode = 0
            _acsFaultString = ""
            _params = New ArrayList

            Dim xmlDoc = Soap.BuildShakeHands(_eventCode, licid, lcid, schemeGUID, acsUsername, acsPassword)

            ' XML files are saved only when the flag for the current event code is set.
            Dim logEnabled As Boolean = False
            If _eventCode = EventCodes.BOOTSTRAP And _logSaveBOOTSTRAP Then
                logEnabled = True
            ElseIf _eventCode = EventCodes.PERIODIC And _logSavePERIODIC Then
                logEnabled = True
            End If

            If logEnabled Then
                Try
                    ' Failures saving the request copy are ignored so that logging never stops the
                    ' handshake.
                    xmlDoc.Save(String.Format("{0}\{1}_REQUEST_{2}_shakehands.xml", _logSaveFolder, Helpers.NowToString, System.Enum.GetName(GetType(EventCodes), _eventCode).ToLower))
                    logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). Write REQUEST shakehands.xml"))
                Catch
                End Try
            End If

            ' Only the handshake carries credentials and no cookie, because the session does not
            ' exist yet.
            Dim webRequest = Helpers.CreateWebRequest(_ACSServer, True, True, Nothing)
            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). CreateWebRequest()"))

            Try
                Dim requestStream As Stream = webRequest.GetRequestStream
                Try
                    xmlDoc.Save(requestStream)
                Finally
                    requestStream.Dispose()
                    requestStream.Close()
                End Try
            Catch ex As Exception
                _errorCode = ErrorCodes.ShakeHandsFailed
                logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsFailed[1]"))
                ' Timeouts are told apart from other failures only by the words "timeout" or
                ' "timed out" in the exception message.
                If ex.Message.ToLower.IndexOf("timeout") > -1 OrElse ex.Message.ToLower.IndexOf("timed out") > -1 Then
                    _errorCode = ErrorCodes.ShakeHandsRequestTimeout
                    logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsRequestTimeout[1]"))
                End If
            End Try

            Dim gotCookie As Boolean = False
            Try
                Dim webResponse = Helpers.GetWebResponse(webRequest)
                logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). GetWebResponse()"))

                ' The body is parsed only when Content-Length is present and positive; otherwise
                ' fault checking is skipped, but the status and cookie checks below still run.
                If IsNumeric(webResponse.Headers("content-length")) AndAlso CInt(webResponse.Headers("content-length")) > 0 Then

                    ' ReadXml infers one table per repeated element name, which is how the Fault
                    ' element is found below by table name and namespace.
                    Dim ds As New DataSet
                    Try
                        ds.ReadXml(webResponse.GetResponseStream)
                        logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ReadXml from WebResponse"))

                    Catch ex As Exception
                        _errorCode = ErrorCodes.ShakeHandsResponseXmlIsCorrupt
                        logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsResponseXmlIsCorrupt"))
                    End Try

                    If logEnabled Then
                        Try
                            Dim path As String = String.Format("{0}\{1}_RESPONSE_{2}_shakehands.xml", _logSaveFolder, Helpers.NowToString, System.Enum.GetName(GetType(EventCodes), _eventCode).ToLower)
                            ds.WriteXml(path, XmlWriteMode.IgnoreSchema)
                            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). Write RESPONSE shakehands.xml"))

                        Catch ex As Exception
                            logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). Cannot write RESPONSE shakehands.xml"))
                        End Try
                    End If

                    ' Only the first table named Fault in the cwmp namespace is checked; the loop
                    ' ends there even if its columns or rows are missing.
                    For Each dt As DataTable In ds.Tables
                        If dt.TableName = "Fault" And dt.Namespace = "urn:dslforum-org:cwmp-1-0" Then
                            If dt.Columns.Contains("FaultCode") And dt.Columns.Contains("FaultString") And dt.Rows.Count > 0 Then
                                Dim dr As DataRow = dt.Rows(0)
                                ' A non-numeric fault code is stored as 0, while the fault string
                                ' is kept as given.
                                _acsFaultCode = IIf(IsNumeric(dr("FaultCode")), dr("FaultCode"), 0)
                                _acsFaultString = dr("FaultString")
                                _errorCode = ErrorCodes.ResponseFaultCode
                                logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ResponseFaultCode"))
                            End If
                            Exit For
                        End If
                    Next

                End If

                ' Error statuses arrive as exceptions from GetWebResponse, so this branch only
                ' sees statuses that complete normally.
                If webResponse.StatusCode = HttpStatusCode.OK Then
                    logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). HttpStatusCode.OK"))
                    If webResponse.Cookies.Count > 0 Then
                        If webResponse.Cookies(Consts.CoockieName_JSESSIONID) IsNot Nothing Then
                            Cookie = webResponse.Cookies(Consts.CoockieName_JSESSIONID)
                            gotCookie = True
                        End If
                    End If
                    ' When no JSESSIONID cookie came back, Cookie is still the empty one passed in
                    ' by RequestParams, so its Value is empty and the handshake counts as failed.
                    If Cookie.Value = "" Then
                        _errorCode = ErrorCodes.ShakeHandsCookieFailure
                        logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsCookieFailure"))
                    End If
                Else
                    _errorCode = ErrorCodes.ShakeHandsStatusCodeNot200
                    logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsStatusCodeNot200"))
                End If
                webResponse.Close()

            Catch ex As Exception
                _errorCode = ErrorCodes.ShakeHandsFailed
                logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsFailed[2]"))
                If ex.Message.ToLower.IndexOf("timeout") > -1 OrElse ex.Message.ToLower.IndexOf("timed out") > -1 Then
                    _errorCode = ErrorCodes.ShakeHandsRequestTimeout
                    logEvents.Add(New LogEvent("HelpersAutoprov.ACS.ACSRequest.ShakeHands(). ErrorCodes.ShakeHandsRequestTimeout[2]"))
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Posts with no request body, using only the session cookie, and reads each
        ''' ParameterValueStruct row of the reply into Params as an ACSParam. Errors are recorded in
        ''' the shared code and not thrown.
        ''' </summary>
        Friend Shared Sub CallParams(ByVal Cookie As Net.Cookie)
            ' Starts with an empty list, so any failure below leaves Params empty unless rows were
            ' already added.
            _params = New ArrayList

            Dim webRequest = Helpers.CreateWebRequest(_ACSServer, False, False, Cookie)

            Try
                Dim webResponse = Helpers.GetWebResponse(webRequest)
                Try
                    ' An explicit "0" length means the server has nothing to send; returning
                    ' leaves Params empty and the error code unchanged, so RequestParams skips the
                    ' status reply.
                    If webResponse.Headers("content-length") = "0" Then
                        Return
                    End If

                    Dim ds As New DataSet
                    Try
                        ' A parse failure is recorded but processing continues, so the empty
                        ' DataSet then also takes the ParameterValueStruct branch below, which
                        ' overwrites this code.
                        ds.ReadXml(webResponse.GetResponseStream)
                    Catch ex As Exception
                        _errorCode = ErrorCodes.CallParamsResponseXmlIsCorrupt
                    End Try

                    Dim logEnabled As Boolean = False
                    If _eventCode = EventCodes.BOOTSTRAP And _logSaveBOOTSTRAP Then
                        logEnabled = True
                    ElseIf _eventCode = EventCodes.PERIODIC And _logSavePERIODIC Then
                        logEnabled = True
                    End If

                    If logEnabled Then
                        Try
                            ds.WriteXml(String.Format("{0}\{1}_RESPONSE_{2}_callparams.xml", _logSaveFolder, Helpers.NowToString, System.Enum.GetName(GetType(EventCodes), _eventCode).ToLower), XmlWriteMode.IgnoreSchema)
                        Catch
                        End Try
                    End If

                    ' The rows come from the table ReadXml inferred for ParameterValueStruct
                    ' elements; each row needs Name and Value columns, or the conversion fails and
                    ' lands in the catch below.
                    If ds.Tables.Contains("ParameterValueStruct") Then
                        Dim dt As DataTable = ds.Tables("ParameterValueStruct")
                        For Each dr As DataRow In dt.Rows
                            _params.Add(New ACSParam(dr("Name"), dr("Value")))
                        Next
                    Else
                        _errorCode = ErrorCodes.CallParamsParameterValueStructNotFound
                    End If

                Catch ex As Exception
                    _errorCode = ErrorCodes.CallParamsResponseXmlIsCorrupt
                Finally
                    webResponse.Close()
                End Try

            Catch ex As Exception
                ' Failures getting the response, including timeouts detected from the message
                ' text, are told apart from parse errors handled above.
                _errorCode = ErrorCodes.CallParamsResponseStreamFailed
                If ex.Message.ToLower.IndexOf("timeout") > -1 OrElse ex.Message.ToLower.IndexOf("timed out") > -1 Then _errorCode = ErrorCodes.CallParamsTimeout
            End Try

        End Sub

        ''' <summary>
        ''' Sends the status reply with the session cookie, then reads and closes the response
        ''' without checking its content; only request or response failures set an error code.
        ''' </summary>
        Friend Shared Sub SendStatus(ByVal Cookie As Net.Cookie)
            Dim xmlDoc = Soap.BuildStatus(_eventCode)

            Dim webRequest = Helpers.CreateWebRequest(_ACSServer, False, False, Cookie)
            Try
                Dim requestStream As Stream = webRequest.GetRequestStream
                xmlDoc.Save(requestStream)
                requestStream.Dispose()
                requestStream.Close()
            Catch ex As Exception
                _errorCode = ErrorCodes.SendStatusFailed
                If ex.Message.ToLower.IndexOf("timeout") > -1 OrElse ex.Message.ToLower.IndexOf("timed out") > -1 Then _errorCode = ErrorCodes.SendStatusRequestTimeout
            End Try

            ' The response is requested even if writing the body failed, so a response failure
            ' overwrites the earlier code.
            Try
                Dim webResponse = Helpers.GetWebResponse(webRequest)
                webResponse.Close()

            Catch ex As Exception
                _errorCode = ErrorCodes.SendStatusFailed
                If ex.Message.ToLower.IndexOf("timeout") > -1 OrElse ex.Message.ToLower.IndexOf("timed out") > -1 Then _errorCode = ErrorCodes.SendStatusResponseTimeout
            End Try
        End Sub

    End Class

End Class
