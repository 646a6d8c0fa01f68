Imports HelpersBrileVia

Public Class SerializationTests

    ''' <summary>
    ''' Marked Serializable for the binary round trips below.
    ''' </summary>
    <Serializable>
    Public Class Item
        Public Property Name As String
        Public Property Amount As Integer
    End Class

    ''' <summary>
    ''' Used to both write and read each buffer; the "other-key" reads below show that a mismatched
    ''' key gives Nothing.
    ''' </summary>
    Private Const Key As String = "test-key"

    <Fact>
    Public Sub Binary_ObjectsListsAndDataSets_RoundTripEncrypted()
        ' Error text comes back by reference and stays empty when both calls succeed.
        Dim err As String = ""
        Dim buffer As Byte() = Data.SerializeObject(err, New Item With {.Name = "a", .Amount = 1}, Key)
        Assert.Equal("a", CType(Data.DeserializeObject(err, buffer, Key), Item).Name)
        Assert.Equal("", err)

        buffer = Data.SerializeObject(New Item With {.Name = "b", .Amount = 2}, True, Key)
        Assert.Equal(2, Data.DeserializeObject(Of Item)(buffer, True, Key).Amount)
        ' The wrong key makes the read return Nothing rather than throw.
        Assert.Null(Data.DeserializeObject(Of Item)(buffer, True, "other-key"))

        buffer = Data.SerializeList(New List(Of Item) From {New Item With {.Name = "c"}, New Item With {.Name = "d"}}, True, Key)
        ' Order is kept: c then d.
        Assert.Equal({"c", "d"}, Data.DeserializeList(Of Item)(buffer, True, Key).Select(Function(i) i.Name))

        Dim ds As New DataSet
        ' The table is built from Item's properties, so DataTableToList can map the row back to an
        ' Item.
        ds.Tables.Add(Data.ListToDataTable(New List(Of Item) From {New Item With {.Name = "e", .Amount = 5}}, ""))
        buffer = Data.SerializeDataset(ds, True, Key)
        Assert.Equal(5, Data.DataTableToList(Of Item)(Data.DeserializeDataset(buffer, True, Key).Tables(0))(0).Amount)
        ' As with single objects, a wrong key gives Nothing.
        Assert.Null(Data.DeserializeDataset(buffer, True, "other-key"))
        ds = New DataSet
        ds.Tables.Add(Data.ListToDataTable(New List(Of Item) From {New Item With {.Name = "f"}}, ""))
        ' The BACKUP_ pair is checked separately on a fresh DataSet.
        buffer = Data.BACKUP_SerializeDataset(ds, True, Key)
        Assert.Equal("f", Data.BACKUP_DeserializeDataset(buffer, True, Key).Tables(0).Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub Xml_GenericsAndArrayLists_RoundTrip()
        ' The given name becomes the root element, and XMLtoGeneric must be given the same name to
        ' read it back.
        Dim doc As System.Xml.XmlDocument = Data.GenericToXML(New Item With {.Name = "a", .Amount = 1}, "item")
        Assert.Equal("item", doc.DocumentElement.Name)
        Assert.Equal(1, Data.XMLtoGeneric(Of Item)(doc.OuterXml, "item").Amount)

        ' The element type is passed both ways, since the XML is read back into an untyped
        ' ArrayList.
        Dim xml As String = Data.SerializeArrayList(New ArrayList From {New Item With {.Name = "b"}}, GetType(Item))
        Assert.Equal("b", CType(Data.DeSerializeArrayList(xml, GetType(Item))(0), Item).Name)
    End Sub

End Class
