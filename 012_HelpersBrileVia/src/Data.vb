Imports System.Xml.Serialization
Imports HelpersBrileVia.Crypt

Public Class Data

    ''' <summary>
    ''' Serializes with BinaryFormatter in binary remoting format, including the schema, and then
    ''' optionally encrypts with DgTools_, which keeps the length. The caller's DataSet is cleared
    ''' and disposed, so it is unusable afterwards. Only BACKUP_DeserializeDataset reads this
    ''' output.
    ''' </summary>
    Public Shared Function BACKUP_SerializeDataset(DS As DataSet, crypted As Boolean, saltKey As String) As Byte()
        DS.RemotingFormat = SerializationFormat.Binary
        DS.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

        Dim binFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim memStream As New IO.MemoryStream
        Dim BinData() As Byte

        binFormatter.Serialize(memStream, DS)
        BinData = memStream.ToArray

        DS.Clear()
        DS.Dispose()

        memStream.Close()
        memStream.Dispose()

        If crypted Then
            Dim crypBuffer(BinData.Length - 1) As Byte
            Crypt.DgTools_.DgEncryptBuffer(BinData, crypBuffer, saltKey)
            Return crypBuffer
        Else
            Return BinData
        End If
    End Function
    ''' <summary>
    ''' Any failure, including bytes that a wrong salt left unreadable, returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function BACKUP_DeserializeDataset(data() As Byte, crypted As Boolean, saltKey As String) As DataSet
        Dim rv As DataSet

        Try
            If crypted Then
                Dim DeCrypBuffer(data.Length - 1) As Byte
                Crypt.DgTools_.DgDecryptBuffer(data, DeCrypBuffer, saltKey)
                data = DeCrypBuffer
            End If

            Dim binFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim memStream As New IO.MemoryStream(data)
            Dim ds As DataSet = CType(binFormatter.Deserialize(memStream), DataSet)
            memStream.Close()
            memStream.Dispose()

            rv = ds

        Catch ex As Exception
            rv = Nothing
        End Try

        Return rv
    End Function

    ''' <summary>
    ''' On failure err gets a message naming the stage that failed and Nothing is returned. On
    ''' success err keeps whatever the caller passed in, so callers should clear it first.
    ''' </summary>
    Public Shared Function SerializeObject(ByRef err As String, inObj As Object, encryptKey As String) As Byte()
        Dim outBuff() As Byte = Nothing
        Dim strm As New IO.MemoryStream
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        Try
            bf.Serialize(strm, inObj)

            outBuff = strm.ToArray
            strm.Dispose()
            strm.Close()

            Try
                ' This inner Try keeps encryption failures apart from serialization failures in
                ' the err text.
                outBuff = Crypt.NinjaToolsXWCG.EncryptBuffer(outBuff, encryptKey)
            Catch ex As Exception
                err = "ERROR; could not encrypt output buffer (encryption method: Crypt.NinjaToolsXWCG.EncryptBuffer()) " & ex.Message
                outBuff = Nothing
            End Try

        Catch ex As Exception
            err = "ERROR; could not serialize object " & ex.Message
        End Try

        Return outBuff
    End Function
    ''' <summary>
    ''' Needs the key used by SerializeObject. A decryption exception reaches the outer handler and
    ''' a deserialization exception the inner one; both return Nothing.
    ''' </summary>
    Public Shared Function DeserializeObject(ByRef err As String, inBuff() As Byte, decryptKey As String) As Object
        Dim outObj As Object = Nothing

        Try
            inBuff = Crypt.NinjaToolsXWCG.DecryptBuffer(inBuff, decryptKey)

            Dim strm As New IO.MemoryStream(inBuff)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

            strm.Position = 0
            Try
                outObj = bf.Deserialize(strm)
            Catch ex As Exception
                err = "ERROR; could not deserialize object " & ex.Message
            End Try

            strm.Dispose()
            strm.Close()
        Catch ex As Exception
            err = "ERROR; could not decrypt input buffer (decryption method: Crypt.NinjaToolsXWCG.DecryptBuffer()) " & ex.Message
        End Try

        Return outObj
    End Function

    ''' <summary>
    ''' Matches BACKUP_SerializeDataset, including disposing DS, but encrypts with the MD5-keyed
    ''' TripleDES. Encrypted output is padded to a multiple of 8 bytes, and only DeserializeDataset
    ''' can read it.
    ''' </summary>
    Public Shared Function SerializeDataset(DS As DataSet, crypted As Boolean, saltKey As String) As Byte()
        DS.RemotingFormat = SerializationFormat.Binary
        DS.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

        Dim binFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim memStream As New IO.MemoryStream
        Dim BinData() As Byte

        binFormatter.Serialize(memStream, DS)
        BinData = memStream.ToArray

        DS.Clear()
        DS.Dispose()

        memStream.Close()
        memStream.Dispose()

        If crypted Then
            BinData = Crypt.TripleDES.EncryptBuffer(BinData, saltKey)
            Return BinData
        Else
            Return BinData
        End If
    End Function
    ''' <summary>
    ''' crypted and saltKey must match the SerializeDataset call. A wrong key, bad padding or
    ''' unreadable data all return Nothing.
    ''' </summary>
    Public Shared Function DeserializeDataset(data() As Byte, crypted As Boolean, saltKey As String) As DataSet
        Dim rv As DataSet

        Try
            If crypted Then
                data = Crypt.TripleDES.DecryptBuffer(data, saltKey)
            End If

            Dim binFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim memStream As New IO.MemoryStream(data)
            Dim ds As DataSet = CType(binFormatter.Deserialize(memStream), DataSet)
            memStream.Close()
            memStream.Dispose()

            rv = ds

        Catch ex As Exception
            rv = Nothing
        End Try

        Return rv
    End Function


    ''' <summary>
    ''' For each table, in order, adds a bold caption label and then a bound DataGrid. A Nothing or
    ''' table-less DataSet gives a single "No data found!" label instead.
    ''' </summary>
    Public Shared Function ReadDataSet(DS As DataSet) As Web.UI.WebControls.PlaceHolder
        Dim rv As New Web.UI.WebControls.PlaceHolder

        If DS Is Nothing OrElse DS.Tables.Count = 0 Then
            Dim LBL_NoDataFound As New Web.UI.WebControls.Label

            LBL_NoDataFound.Text = "No data found!"
            rv.Controls.Add(LBL_NoDataFound)
        Else
            Dim dt As DataTable
            For Each dt In DS.Tables
                Dim LBL_TableName As New Web.UI.WebControls.Label
                LBL_TableName.Text = dt.TableName
                LBL_TableName.Style.Add("font", "bold 14px verdana")
                LBL_TableName.Style.Add("padding-top", "10px")
                LBL_TableName.Style.Add("padding-bottom", "30px")
                rv.Controls.Add(LBL_TableName)

                Dim DG_Data As New Web.UI.WebControls.DataGrid
                DG_Data.DataSource = dt
                DG_Data.DataBind()
                rv.Controls.Add(DG_Data)
            Next
        End If

        Return rv
    End Function


    ''' <summary>
    ''' With DTDs prohibited and no resolver, a document containing a DOCTYPE fails and, like any
    ''' read error, returns Nothing. Closing the StreamReader in Finally also closes the caller's
    ''' stream.
    ''' </summary>
    Public Shared Function XmlToDataset(xmlStream As System.IO.Stream) As DataSet
        Dim rv As New DataSet
        Dim sr As New System.IO.StreamReader(xmlStream)
        Try
            Dim settings As New System.Xml.XmlReaderSettings
            settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            Dim xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(sr, settings)
            rv.ReadXml(xr)
        Catch ex As Exception
            rv = Nothing
        Finally
            sr.Close()
            sr.Dispose()
        End Try

        Return rv
    End Function

    ''' <summary>
    ''' The FileStream opens outside any Try, so a missing or unreadable file throws to the caller
    ''' instead of returning Nothing.
    ''' </summary>
    Public Shared Function XmlToDataset(xmlPath As String) As DataSet
        Dim fs As New System.IO.FileStream(xmlPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim rv As DataSet = XmlToDataset(fs)
        fs.Close()
        fs.Dispose()
        Return rv
    End Function


    ''' <summary>
    ''' The extra type lets XmlSerializer write ArrayList elements of that type. Elements of other
    ''' unregistered complex types make Serialize throw, and the exception is rethrown after the
    ''' stream closes.
    ''' </summary>
    Public Shared Function SerializeArrayList(list As ArrayList, typeofListObjects As Type) As String
        Dim doc As New Global.System.Xml.XmlDocument
        Dim types(0) As Type
        types(0) = typeofListObjects
        Dim ser As New XmlSerializer(GetType(ArrayList), types)
        Dim streamz As New IO.MemoryStream

        Try
            ser.Serialize(streamz, list)
            ' Rewinds so that XmlDocument.Load reads from the start of what Serialize wrote.
            streamz.Position = 0
            doc.Load(streamz)
            Return doc.InnerXml

        Catch ex As Exception
            Throw
        Finally
            streamz.Close()
            streamz.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Needs the element type used by SerializeArrayList. The result is converted to ArrayList at
    ''' runtime, and XML or conversion errors are rethrown after the reader closes.
    ''' </summary>
    Public Shared Function DeSerializeArrayList(serializedData As String, typeofListObjects As Type) As ArrayList
        Dim rv As New ArrayList
        Dim types(0) As Type

        types(0) = typeofListObjects
        Dim ser As New XmlSerializer(GetType(ArrayList), types)
        Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(serializedData))

        Try
            Dim obj As Object = ser.Deserialize(reader)
            rv = obj
        Catch ex As Exception
            Throw
        Finally
            reader.Close()
        End Try

        Return rv
    End Function

    ''' <summary>
    ''' Makes one column per public field of T and ignores properties. Nullable fields get their
    ''' underlying type, and Nothing values are stored as DBNull: a field Age As Integer? becomes an
    ''' Integer column, and an item without Age gets DBNull.
    ''' </summary>
    Public Shared Function ListToDataTable(Of T)(list As List(Of T)) As DataTable
        Dim rv As New DataTable

        Dim fields() = GetType(T).GetFields()
        For Each field In fields
            rv.Columns.Add(field.Name, If(Nullable.GetUnderlyingType(field.FieldType), field.FieldType))
        Next

        For Each item As T In list
            Dim row As DataRow = rv.NewRow()

            For Each field In fields
                row(field.Name) = If(field.GetValue(item), DBNull.Value)
            Next
            rv.Rows.Add(row)
        Next

        Return rv
    End Function

End Class
