Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json

''' <summary>
''' Converts data between DataSets, typed objects, lists, XML strings and byte arrays, and formats
''' dates, numbers, currency and GUID text for display. The binary paths run BinaryFormatter over a
''' MemoryStream and can pass the bytes through Crypt.NinjaToolsXWCG or Crypt.TripleDES. Bytes
''' should be read back by the matching Deserialize method with the same crypted flag and key, since
''' the two dataset pairs use different ciphers. Reflection-based mappers turn list items into
''' DataTable rows by property index and turn rows back into objects by matching column names to
''' property names. The Formatting class works on single values and shares no state with Data.
''' </summary>
Public Class Data

#Region "| DATA MANAGEMENT |"

    Public Shared Function BACKUP_SerializeDataset(ByVal DS As DataSet, ByVal crypted As Boolean, ByVal saltKey As String) As Byte()
        ' Binary remoting format with the schema embedded lets BACKUP_DeserializeDataset rebuild
        ' tables and columns from the bytes alone, without a separately supplied schema.
        DS.RemotingFormat = SerializationFormat.Binary
        DS.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

        Dim binFormatter As New BinaryFormatter
        Dim data As Byte()
        Dim MS As New MemoryStream
        binFormatter.Serialize(MS, DS)
        data = MS.ToArray
        ' The caller's DataSet is emptied and disposed here, so it must not be used after this
        ' call; only the returned bytes still carry its data.
        DS.Clear()
        DS.Dispose()

        MS.Close()
        MS.Dispose()

        ' Only the cipher differs from SerializeDataset, so bytes from this method must be read
        ' with BACKUP_DeserializeDataset using the same crypted flag and key.
        If crypted Then
            Return Crypt.NinjaToolsXWCG.EncryptBuffer(data, saltKey)
        Else
            Return data
        End If
    End Function

    Public Shared Function BACKUP_DeserializeDataset(ByVal data As Byte(), ByVal crypted As Boolean, ByVal saltKey As String) As DataSet
        Try
            ' Decryption runs before deserialization, and any exception in either step reaches the
            ' empty Catch, so a wrong key, corrupt bytes or a stream holding something other than
            ' a DataSet all return Nothing rather than throwing.
            If crypted Then
                data = Crypt.NinjaToolsXWCG.DecryptBuffer(data, saltKey)
            End If

            Dim binFormatter As New BinaryFormatter

            Dim DS As DataSet
            Dim MS As New MemoryStream(data)
            DS = binFormatter.Deserialize(MS)
            MS.Close()
            MS.Dispose()

            Return DS

        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Always encrypts, because there is no crypted flag. Errors come back through err and are not
    ''' thrown. If serialization fails, err is set and Nothing is returned. If only encryption
    ''' fails, err is set but the plain serialized bytes are returned, so callers must check err
    ''' before using the buffer. err is left untouched on success, so a reused variable should be
    ''' cleared first.
    ''' </summary>
    Public Shared Function SerializeObject(ByRef err As String, ByVal inObj As Object, ByVal encryptKey As String) As Byte()
        Dim outBuff As Byte() = Nothing
        Dim MS As New MemoryStream
        Dim binFormatter As New BinaryFormatter

        Try
            binFormatter.Serialize(MS, inObj) ' serialize the input object into the memory stream
            outBuff = MS.ToArray ' buffer from memory stream
            MS.Dispose()
            MS.Close()

            Try
                outBuff = Crypt.NinjaToolsXWCG.EncryptBuffer(outBuff, encryptKey)
            Catch ex As Exception
                err = "ERROR; could not encrypt output buffer (encryption method: Crypt.NinjaToolsXWCG.EncryptBuffer()) " & ex.Message
            End Try

        Catch ex As Exception
            err = "ERROR; could not serialize object " & ex.Message
        End Try

        Return outBuff
    End Function

    ''' <summary>
    ''' Reverses SerializeObject with the same cipher. A decrypt failure skips deserialization and
    ''' sets err to the decrypt message. A deserialize failure sets err from the inner Catch. In
    ''' both cases Nothing is returned.
    ''' </summary>
    Public Shared Function DeserializeObject(ByRef err As String, ByVal inBuff As Byte(), ByVal decryptKey As String) As Object
        Dim obj As Object = Nothing
        Try
            inBuff = Crypt.NinjaToolsXWCG.DecryptBuffer(inBuff, decryptKey)
            Dim MS As MemoryStream
            Dim binFormatter As BinaryFormatter

            MS = New MemoryStream(inBuff)
            binFormatter = New BinaryFormatter
            MS.Position = 0

            Try
                obj = binFormatter.Deserialize(MS)
            Catch ex As Exception
                err = "ERROR; could not deserialize object " & ex.Message
            End Try

            MS.Dispose()
            MS.Close()

        Catch ex As Exception
            err = "ERROR; could not decrypt input buffer (decryption method: Crypt.NinjaToolsXWCG.DecryptBuffer()) " & ex.Message
        End Try

        Return obj
    End Function

    ''' <summary>
    ''' Follows the same steps as BACKUP_SerializeDataset, including clearing and disposing the
    ''' caller's DataSet, but the crypted path uses Crypt.TripleDES, so the result should be read
    ''' only with DeserializeDataset.
    ''' </summary>
    Public Shared Function SerializeDataset(ByVal DS As DataSet, ByVal crypted As Boolean, ByVal saltKey As String) As Byte()
        DS.RemotingFormat = SerializationFormat.Binary
        DS.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

        Dim binFormatter As New BinaryFormatter
        Dim data As Byte()
        Dim MS As New MemoryStream
        binFormatter.Serialize(MS, DS)
        data = MS.ToArray
        DS.Clear()
        DS.Dispose()

        MS.Close()
        MS.Dispose()

        If crypted Then
            Return Crypt.TripleDES.EncryptBuffer(data, saltKey)
        Else
            Return data

        End If
    End Function

    ''' <summary>
    ''' Returns Nothing on any failure, so a wrong key, a corrupt buffer and a non-DataSet payload
    ''' look the same to the caller.
    ''' </summary>
    Public Shared Function DeserializeDataset(ByVal data As Byte(), ByVal crypted As Boolean, ByVal saltKey As String) As DataSet
        Try
            If crypted Then
                data = Crypt.TripleDES.DecryptBuffer(data, saltKey)
            End If

            Dim binFormatter As New BinaryFormatter

            Dim DS As DataSet
            Dim MS As New MemoryStream(data)
            DS = binFormatter.Deserialize(MS)
            MS.Close()
            MS.Dispose()

            Return DS

        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a control tree holding, for each table in order, a bold caption Label followed by a
    ''' DataGrid bound to that table. A null DataSet or one with no tables yields a single "No data
    ''' found!" label instead.
    ''' </summary>
    Public Shared Function ReadDataSet(ByVal DS As DataSet) As PlaceHolder
        Dim result As New PlaceHolder

        If DS Is Nothing OrElse DS.Tables.Count = 0 Then
            Dim L As New Label
            L.Text = "No data found!"
            result.Controls.Add(L)
        Else
            For Each t As DataTable In DS.Tables
                Dim L As New Label
                L.Text = t.TableName
                L.Style.Add("font", "bold 14px verdana")
                L.Style.Add("padding-top", "10px")
                L.Style.Add("padding-bottom", "30px")
                result.Controls.Add(L)

                Dim DG As New System.Web.UI.WebControls.DataGrid
                DG.DataSource = t
                ' DataBind runs now, so the grid holds the table's rows as they are at this call,
                ' not as they are at page render.
                DG.DataBind()
                result.Controls.Add(DG)
            Next
        End If

        Return result
    End Function

#End Region

#Region "| XML MANAGEMENT |"

    ''' <summary>
    ''' Read errors are swallowed, so malformed XML returns the DataSet as ReadXml left it, possibly
    ''' with no tables. Closing the StreamReader also closes the caller's stream, which cannot be
    ''' reused afterwards.
    ''' </summary>
    Public Shared Function XmlToDataset(ByVal xmlStream As Stream) As DataSet
        Dim DS As New DataSet
        Dim XR As New StreamReader(xmlStream)
        Try
            DS.ReadXml(XR)
        Catch ex As Exception
        Finally
            XR.Close()
            XR.Dispose()
        End Try

        Return DS
    End Function

    ''' <summary>
    ''' Opens the file read-only and delegates to the stream overload. A missing file throws here,
    ''' before the overload's error swallowing can apply.
    ''' </summary>
    Public Shared Function XmlToDataset(ByVal xmlPath As String) As DataSet
        Dim FS As New FileStream(xmlPath, FileMode.Open, FileAccess.Read)
        Dim DS As DataSet = XmlToDataset(FS)
        FS.Close()
        FS.Dispose()

        Return DS
    End Function

#Region "| Serialize XML |"

    ''' <summary>
    ''' Uses xmlSerilalizer to serialize the input arraylist, also takes into account the typeof the contents of the arraylist
    ''' </summary>
    ''' <param name="list">INPUT arraylist</param>
    ''' <param name="typeofListObjects">type of the input arraylist</param>
    Public Shared Function SerializeArrayList(ByVal list As ArrayList, ByVal typeofListObjects As Type) As String
        Dim xmlDoc As New XmlDocument
        ' The element type is passed as an extra type so XmlSerializer can write and read items
        ' held as Object inside the ArrayList; without it, items of a custom class make the
        ' serializer throw InvalidOperationException.
        Dim extraTypes As Type() = New Type(0) {}
        extraTypes(0) = typeofListObjects
        Dim xmls As New XmlSerializer(GetType(ArrayList), extraTypes)
        Dim MS As New MemoryStream
        Try
            xmls.Serialize(MS, list)
            ' Rewinding after the write lets XmlDocument.Load read from the first byte; at the end
            ' of the stream Load would find no root element and throw.
            MS.Position = 0
            xmlDoc.Load(MS)
            Return xmlDoc.InnerXml
        Catch ex As Exception
            Throw
        Finally
            MS.Close()
            MS.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Uses xmlSerilalizer to deserialize the input string, also takes into account the typeof the contents of the arraylist
    ''' </summary>
    ''' <param name="serializedData">serialized data</param>
    ''' <param name="typeofListObjects">type of the input objcet list</param>
    Public Shared Function DeSerializeArrayList(ByVal serializedData As String, ByVal typeofListObjects As Type) As ArrayList
        Dim result As New ArrayList
        ' Must be given the same element type used in SerializeArrayList, otherwise items written
        ' with that type are not recognised and Deserialize throws.
        Dim extraTypes As Type() = New Type(0) {}
        extraTypes(0) = typeofListObjects
        Dim xmls As New XmlSerializer(GetType(ArrayList), extraTypes)
        Dim XR As XmlReader = XmlReader.Create(New StringReader(serializedData))
        Try
            result = CType(xmls.Deserialize(XR), ArrayList)
        Catch ex As Exception
            Throw
        Finally
            XR.Close()
        End Try

        Return result
    End Function

#End Region

#End Region

#Region "| GENERIC SERIALIZATION & DESERIALIZATION |"

#Region "| DataTable <- -> Generic |"

    ''' <summary>
    ''' Columns come from T's public properties through TypeDescriptor, and each row's values are
    ''' read by the same index, so column i always holds property i. The table is named after T's
    ''' simple name, e.g. a List(Of Customer) gives a table named Customer. A Nullable property type
    ''' makes Columns.Add throw NotSupportedException, because DataColumn does not accept Nullable
    ''' types.
    ''' </summary>
    Public Shared Function ListToDataTable(Of T)(ByVal list As IList(Of T), ByVal dataMember As String) As DataTable
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
        Dim table As New DataTable(GetType(T).Name)
        For Each prop As PropertyDescriptor In props
            table.Columns.Add(prop.Name, prop.PropertyType)
        Next
        ' One values array is reused for every row; this works because Rows.Add copies the values
        ' into the new row.
        Dim values As Object() = New Object(props.Count - 1) {}
        For Each item As T In list
            For i As Integer = 0 To values.Length - 1
                values(i) = props(i).GetValue(item)
            Next
            table.Rows.Add(values)
        Next

        Return table
    End Function

    ''' <summary>
    ''' The property list is read once and shared across all rows. An empty table gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function DataTableToList(Of T As New)(ByVal dt As DataTable) As IList(Of T)
        Dim properties As IList(Of Reflection.PropertyInfo) = GetType(T).GetProperties.ToList
        Dim result As IList(Of T) = New List(Of T)

        For Each row As DataRow In dt.Rows
            result.Add(CreateItemFromRow(Of T)(row, properties))
        Next

        Return result
    End Function

    Public Shared Function DataRowToGeneric(Of T As New)(ByVal dr As DataRow) As T
        Dim properties As IList(Of Reflection.PropertyInfo) = GetType(T).GetProperties.ToList
        Return CreateItemFromRow(Of T)(dr, properties)
    End Function

    ''' <summary>
    ''' Each property is filled from the column with the same name. A missing column, or a value
    ''' SetValue cannot assign, throws inside the Try, and that property keeps its default. Partly
    ''' filled objects can therefore come back with no error reaching the caller.
    ''' </summary>
    Private Shared Function CreateItemFromRow(Of T As New)(ByVal dr As DataRow, ByVal properties As IList(Of Reflection.PropertyInfo)) As T
        Dim item As T = Activator.CreateInstance(Of T)()
        For Each pro As Reflection.PropertyInfo In properties
            Try
                Dim fromDb As Object = dr(pro.Name)
                Dim paramValue As Object = Nothing

                ' Byte values become Boolean (0 gives False, anything else True), matching
                ' GetSimpleDataType's mapping of Byte columns to Boolean properties. Int64 values
                ' become Integer, and one outside the Integer range raises OverflowException,
                ' which leaves that property unset.
                If TypeOf fromDb Is Byte Then
                    paramValue = CType(fromDb, Boolean)
                ElseIf TypeOf fromDb Is Int64 Then
                    paramValue = CType(fromDb, Integer)
                Else
                    paramValue = fromDb
                End If

                pro.SetValue(item, paramValue, Nothing)
            Catch ex As Exception
            End Try
        Next
        Return item
    End Function

#End Region

#Region "| Binary <- -> Generic |"

    ''' <summary>
    ''' Unlike the err overload, exceptions here propagate and encryption is optional; pass the same
    ''' crypted flag and key to DeserializeObject(Of T).
    ''' </summary>
    Public Shared Function SerializeObject(Of T)(ByVal obj As T, ByVal crypted As Boolean, ByVal encryptionKey As String) As Byte()
        Dim binFormatter As New BinaryFormatter
        Dim data As Byte()
        Dim MS As New MemoryStream
        binFormatter.Serialize(MS, obj)
        data = MS.ToArray
        MS.Flush()
        MS.Close()
        MS.Dispose()

        If crypted Then
            Return Crypt.NinjaToolsXWCG.EncryptBuffer(data, encryptionKey)
        Else
            Return data

        End If
    End Function

    Public Shared Function DeserializeObject(Of T)(ByVal data As Byte(), ByVal crypted As Boolean, ByVal encryptionKey As String) As T
        Try
            If crypted Then
                data = Crypt.NinjaToolsXWCG.DecryptBuffer(data, encryptionKey)
            End If

            Dim binFormatter As New BinaryFormatter

            Dim obj As T
            Dim MS As New MemoryStream(data)
            ' Any failure, including a payload of another type, ends in the Catch returning
            ' Nothing, which for a value type T becomes its default, e.g. 0 for Integer.
            obj = binFormatter.Deserialize(MS)
            MS.Flush()
            MS.Close()
            MS.Dispose()

            Return obj

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The list object itself is serialized, so its concrete class, not just IList(Of T), is
    ''' recorded in the bytes and must be serializable.
    ''' </summary>
    Public Shared Function SerializeList(Of T)(ByVal list As IList(Of T), ByVal crypted As Boolean, ByVal encryptionKey As String) As Byte()
        Dim binFormatter As New BinaryFormatter
        Dim data As Byte()
        Dim MS As New MemoryStream
        binFormatter.Serialize(MS, list)
        data = MS.ToArray
        MS.Flush()
        MS.Close()
        MS.Dispose()

        If crypted Then
            Return Crypt.NinjaToolsXWCG.EncryptBuffer(data, encryptionKey)
        Else
            Return data

        End If
    End Function

    ''' <summary>
    ''' Failure gives a new empty List(Of T) rather than Nothing, so callers cannot tell a failed
    ''' read from a stored empty list.
    ''' </summary>
    Public Shared Function DeserializeList(Of T As New)(ByVal data As Byte(), ByVal crypted As Boolean, ByVal encryptionKey As String) As IList(Of T)
        Try
            If crypted Then
                data = Crypt.NinjaToolsXWCG.DecryptBuffer(data, encryptionKey)
            End If

            Dim binFormatter As New BinaryFormatter

            Dim obj As IList(Of T)
            Dim MS As New MemoryStream(data)
            obj = binFormatter.Deserialize(MS)
            MS.Flush()
            MS.Close()
            MS.Dispose()

            Return obj

        Catch ex As Exception
            Return New List(Of T)
        End Try
    End Function

#End Region

#Region "| XML <- -> Generic |"

    ''' <summary>
    ''' The serializer uses obj's runtime type rather than T, so a derived instance is written with
    ''' its own members. obj must not be Nothing, or GetType throws. rootNode replaces the type name
    ''' as the root element name.
    ''' </summary>
    Public Shared Function GenericToXML(Of T As New)(ByVal obj As T, ByVal rootNode As String) As XmlDocument
        Dim result As XmlDocument = Nothing
        Dim serializer As New System.Xml.Serialization.XmlSerializer(obj.GetType(), New XmlRootAttribute(rootNode))
        Using ms As New MemoryStream()
            serializer.Serialize(ms, obj)
            ms.Position = 0
            Dim settings As New XmlReaderSettings()
            ' Whitespace between elements, such as indentation, is dropped, so the loaded document
            ' holds no whitespace-only nodes.
            settings.IgnoreWhitespace = True
            Using xr As XmlReader = XmlReader.Create(ms, settings)
                result = New XmlDocument()
                result.Load(xr)
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' rootNode must match the root element written, e.g. the name given to GenericToXML. A
    ''' mismatch, malformed XML or a DOCTYPE all end in the empty Catch, and the method returns
    ''' Nothing, which is the default for a value type T.
    ''' </summary>
    Public Shared Function XMLtoGeneric(Of T)(ByVal xml As String, ByVal rootNode As String) As T
        Dim SR As StringReader = Nothing
        Dim XR As XmlTextReader = Nothing

        Try
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T), New XmlRootAttribute(rootNode))

            SR = New StringReader(xml)
            XR = New XmlTextReader(SR)
            ' With Prohibit set, any DOCTYPE in the input raises an error instead of being
            ' processed.
            XR.DtdProcessing = DtdProcessing.Prohibit

            Return DirectCast(serializer.Deserialize(XR), T)

        Catch ex As Exception
        Finally
            If SR IsNot Nothing Then SR.Close()
            If XR IsNot Nothing Then XR.Close()
        End Try

        Return Nothing
    End Function

#End Region

#End Region

#Region "| CREATE GENERIC CLASS FROM DATABASE TABLE |"

    ''' <summary>
    ''' Emits Visual Basic source for a class with one property per column of the DataTable that
    ''' SQL2.SELECT_FROM_TABLE_LIMIT_0 returns for tableName; only its TableName and columns are
    ''' read. Example: columns Id of Int32 and Active of Byte give the lines "Public Class" plus the
    ''' table name, "Public Property Id As Int32", "Public Property Active As Boolean" and "End
    ''' Class".
    ''' </summary>
    Public Shared Function CreateGenericClassFromDbTable(ByVal tableName As String, ByVal htmlOutput As Boolean) As String
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE_LIMIT_0(tableName)

        Dim result As String

        Dim sb As New StringBuilder
        sb.AppendFormat("Public Class {0}", dt.TableName)
        For Each dc As DataColumn In dt.Columns
            sb.AppendLine()
            sb.AppendFormat("Public Property {0} As {1}", dc.ColumnName, GetSimpleDataType(dc.DataType))
        Next
        sb.AppendLine()
        sb.Append("End Class")

        result = sb.ToString

        If htmlOutput Then
            ' For HTML output, line breaks become <br> so each generated line shows separately in
            ' a page.
            result = Replace(result, Environment.NewLine, "<br>")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only Byte is remapped. Every other type keeps its short CLR name, e.g. Int32, String or
    ''' DateTime.
    ''' </summary>
    Private Shared Function GetSimpleDataType(ByVal dataType As Type) As String
        Select Case dataType
            Case GetType(Byte) : Return "Boolean"
            Case Else : Return dataType.Name
        End Select
    End Function

#End Region

End Class

''' <summary>
''' Stateless helpers that turn dates, doubles and GUID strings into display text, several of them
''' with an HTML option that turns spaces into non-breaking ones.
''' </summary>
Public Class Formatting

    Public Shared Function FormatDate(ByVal inDate As DateTime,
                                      ByVal langCode As LanguageCodes,
                                      ByVal appendHours As Boolean,
                                      ByVal appendMinutes As Boolean,
                                      ByVal appendSeconds As Boolean,
                                      ByVal noWrap As Boolean) As String
        Dim result As String

        ' A DateTime compared to Nothing is compared with DateTime.MinValue, so the default value
        ' formats as an empty string, and any date in year 1899 shows as "---".
        If inDate = Nothing OrElse IsDBNull(inDate) Then
            result = ""

        ElseIf inDate.Year = 1899 Then
            result = "---"

        Else
            ' An empty format string means the general date/time pattern of langCode's culture.
            ' The text is split on spaces, and only the first piece (date) and second piece (time)
            ' are used, so an AM/PM designator is dropped. Time parts nest, so minutes appear only
            ' with hours and seconds only with minutes, e.g. a time of 14:05:30 with hours and
            ' minutes requested gives the date followed by " 14:05".
            Dim sDate As String = inDate.ToString("", New System.Globalization.CultureInfo(langCode))
            Dim dateAndTime As String() = Split(sDate, " ")
            Dim Data As String = dateAndTime(0)
            Dim Ora As String = dateAndTime(1)

            Dim orarioSplit As String() = Split(Ora, ":")

            result = Data
            If appendHours Then
                result = String.Format("{0} {1}", result, orarioSplit(0))
                If appendMinutes Then
                    result = String.Format("{0}:{1}", result, orarioSplit(1))
                    If appendSeconds Then
                        result = String.Format("{0}:{1}", result, orarioSplit(2))
                    End If
                End If
            End If
        End If

        If noWrap Then
            ' Replacing spaces with &nbsp; keeps the value on one line when rendered as HTML.
            result = Replace(result, " ", "&nbsp;")
        End If

        Return result
    End Function

    Public Shared Function FormatDouble(ByVal inDouble As Double, Optional ByVal precision As Integer = 2) As String
        ' Rounds to precision digits with a leading zero and no grouping, then turns each "." into
        ' ",". An all-zero fraction is dropped, e.g. 3.5 gives "3,50" while 3.001 with precision 2
        ' gives "3,00" and then "3". With precision 0 there is no fraction, so the text is
        ' unchanged.
        Dim result As String = FormatNumber(inDouble, precision, TriState.True, TriState.False, TriState.False)
        result = Replace(result, ".", ",")

        Dim splitted As String() = Split(result, ",")
        If splitted.Length > 1 AndAlso CDbl(splitted(1)) = 0 Then
            result = splitted(0)
        End If

        Return result
    End Function

    Public Shared Function RoundDouble(ByVal inDouble As Double) As Double
        ' Math.Round without a mode rounds exact halves to the even digit, e.g. 0.125 gives 0.12.
        Return Math.Round(inDouble, 2)
    End Function

    Public Shared Function DoubleToCurrency(ByVal inDouble As Double, Optional ByVal noWrap As Boolean = False) As String
        ' "c" uses the current thread culture's currency format, so the symbol, its position and
        ' the separators depend on that culture.
        Dim result As String = inDouble.ToString("c")

        If noWrap Then
            result = Replace(result, " ", "&nbsp;")
        End If

        Return result
    End Function

    Public Shared Function DoubleToCurrency(ByVal inDouble As Double, ByVal appendSymbol As String, Optional ByVal noWrap As Boolean = False) As String
        Dim result As String = inDouble.ToString("c")
        ' Cuts the text at the first space and appends appendSymbol, which replaces a trailing
        ' symbol only for cultures that put a space before it, e.g. "12,50 €" becomes "12,50 "
        ' plus appendSymbol. Text with no space is returned unchanged, and appendSymbol is
        ' ignored.
        If result > "" AndAlso result.IndexOf(" ") > -1 Then
            result = result.Substring(0, result.IndexOf(" "))
            result = result & " " & appendSymbol
        End If

        If noWrap Then
            result = Replace(result, " ", "&nbsp;")
        End If

        Return result
    End Function

    Public Shared Function GuidToRegitryGuid(ByVal inGUID As String, ByVal appendLeftBraket As Boolean) As String
        ' Only a 32-character string is reformatted. Empty or other-length input is returned as
        ' is.
        If inGUID = "" OrElse inGUID.Length <> 32 Then Return inGUID

        Dim leftParenthesis As String = IIf(appendLeftBraket, "{", "")
        ' The 32 characters are cut into groups of 8, 4, 4, 4 and 12 and joined with dashes inside
        ' braces, e.g. "0123456789abcdef0123456789abcdef" with appendLeftBraket False gives
        ' "{01234567-89ab-cdef-0123-456789abcdef}".
        Dim guid1 As String = inGUID.Substring(0, 8)
        Dim guid2 As String = inGUID.Substring(8, 4)
        Dim guid3 As String = inGUID.Substring(12, 4)
        Dim guid4 As String = inGUID.Substring(16, 4)
        Dim guid5 As String = inGUID.Substring(20, 12)
        Dim guids As String() = {leftParenthesis, guid1, guid2, guid3, guid4, guid5}
        Return String.Format("{{{0}{1}-{2}-{3}-{4}-{5}}}", guids)
    End Function

End Class
