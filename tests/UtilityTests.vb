Imports System.IO

<Serializable()>
Public Class Order
    Public Property Code As String
    Public Property Qty As Integer?
    Public Property Note As String
End Class

Public Class OrderCopy
    Public Property Code As String
    Public Property Qty As Integer?
    Public Property Extra As String
End Class

Public Class OrderHeader
    Public Property CodeHeader As String
    Public Property QtyHeader As Integer?
End Class

Public Class UtilityTests
    ''' <summary>
    ''' The second order leaves Qty and Note unset, so every conversion below is also checked on
    ''' missing values.
    ''' </summary>
    Private Shared ReadOnly _Orders As New List(Of Order) From {New Order With {.Code = "A", .Qty = 1, .Note = "n"}, New Order With {.Code = "B"}}

    ''' <summary>
    ''' Uses late binding on Code and Qty, so any element type with those two properties works; CStr
    ''' of an empty Qty gives an empty string, so the shared orders read "A=1;B=".
    ''' </summary>
    Private Shared Function _Describe(poList As IEnumerable(Of Object)) As String
        Return String.Join(";", poList.Select(Function(x) CStr(x.Code) & "=" & CStr(x.Qty)))
    End Function

    <Fact>
    Public Sub ConvertTo_ListToTableWithMapping_AndBack()
        ' The mapping key "qty" is lowercase but still renames the Qty column to Quantity, so
        ' property names are matched without regard to case.
        Dim loTable As DataTable = R_Utility.R_ConvertTo(_Orders, False, New Dictionary(Of String, String) From {{"qty", "Quantity"}})
        Assert.Equal("Order:Code,Quantity,Note", loTable.TableName & ":" & String.Join(",", loTable.Columns.Cast(Of DataColumn).Select(Function(x) x.ColumnName)))
        ' The nullable Qty becomes a plain Integer column, and the unset value in the second row
        ' is stored as DBNull.
        Assert.Equal(GetType(Integer), loTable.Columns("Quantity").DataType)
        Assert.Equal(DBNull.Value, loTable.Rows(1)("Quantity"))
        ' The rows are left in the Added state rather than accepted.
        Assert.Equal(DataRowState.Added, loTable.Rows(0).RowState)

        ' Round trip from list to table and back; with no mapping, the column names match the
        ' property names again.
        Dim loBack = R_Utility.R_ConvertTo(Of Order)(R_Utility.R_ConvertTo(_Orders))
        Assert.Equal("A=1;B=", _Describe(loBack))
        ' DataTable.Select returns an array of DataRow, so a list of rows can be converted as well
        ' as a whole table.
        Assert.Equal("B=", _Describe(R_Utility.R_ConvertTo(Of Order)(loTable.Select("Code = 'B'").ToList)))
        ' Order has three public properties, and each becomes a column.
        Assert.Equal(3, R_Utility.R_Createtable(Of Order)().Columns.Count)
    End Sub

    <Fact>
    Public Sub ConvertObjectToObject_CopiesSharedNames()
        ' Only properties whose names match are copied; Note has no target and Extra stays unset,
        ' so the type, generic and two-type overloads all give the same result.
        Assert.Equal("A=1", _Describe({R_Utility.R_ConvertObjectToObject(_Orders(0), GetType(OrderCopy))}))
        Assert.Equal("A=1", _Describe({R_Utility.R_ConvertObjectToObject(Of OrderCopy)(_Orders(0))}))
        Assert.Equal("A=1", _Describe({R_Utility.R_ConvertObjectToObject(Of Order, OrderCopy)(_Orders(0))}))
        Assert.Equal("A=1;B=", _Describe(R_Utility.R_ConvertCollectionToCollection(_Orders, GetType(OrderCopy)).Cast(Of OrderCopy)))
        Assert.Equal("A=1;B=", _Describe(R_Utility.R_ConvertCollectionToCollection(Of OrderCopy)(_Orders)))
        Assert.Equal("A=1;B=", _Describe(R_Utility.R_ConvertCollectionToCollection(Of Order, OrderCopy)(_Orders)))

        ' "{0}Header" is a name pattern, so Code fills CodeHeader and Qty fills QtyHeader.
        Dim loHeader = R_Utility.R_MapObjectToObject(Of Order, OrderHeader)(_Orders(0), "{0}Header")
        Assert.Equal("A=1", loHeader.CodeHeader & "=" & loHeader.QtyHeader)
    End Sub

    <Fact>
    Public Sub ChunkData_SplitsAndCombines()
        Dim loList As List(Of String) = Enumerable.Range(1, 100).Select(Function(x) "item" & x).ToList
        ' 100 strings are serialized and cut into 64-byte pieces, and only the last piece may be
        ' shorter.
        Dim loChunks As IList(Of Byte()) = R_Utility.R_GetChunkData(loList, 64)
        Assert.True(loChunks.Count > 2)
        Assert.True(loChunks.Take(loChunks.Count - 1).All(Function(x) x.Length = 64))
        ' Joining the pieces and deserializing them restores the same strings in the same order.
        Assert.Equal(loList, R_Utility.R_CombineData(Of String)(loChunks))
        Assert.Equal(New Byte() {1, 2, 3}, R_Utility.R_CombineArray(New Byte() {1}, New Byte() {2, 3}))
        ' A Nothing first array counts as empty.
        Assert.Equal(New Byte() {2}, R_Utility.R_CombineArray(Nothing, New Byte() {2}))
        ' Two arbitrary bytes are not a valid payload, and the failure comes out as R_Exception.
        Assert.Throws(Of R_Exception)(Function() R_Utility.R_CombineData(Of String)({New Byte() {1, 2}}))
    End Sub

    <Fact>
    Public Sub Serialize_Clone_AndXml()
        ' Clone needs a serializable type, which is why Order carries the attribute.
        Dim loClone As Order = R_Utility.Clone(_Orders(0))
        Assert.NotSame(_Orders(0), loClone)
        Assert.Equal("A=1", _Describe({loClone}))
        Assert.Equal("A=1", _Describe({R_Utility.Deserialize(R_Utility.Serialize(_Orders(0)))}))

        Dim lcXml As String = R_Utility.ObjectToXML(_Orders(0))
        Assert.Contains("<Code>A</Code>", lcXml)
        Assert.Equal("A=1", _Describe({R_Utility.XMLToObject(Of Order)(lcXml)}))
#Disable Warning BC40000
        Assert.Equal("A=1", _Describe({R_Utility.XMLToObject(lcXml, New Order)}))
#Enable Warning BC40000
        ' Text that cannot be parsed gives Nothing rather than an exception.
        Assert.Null(R_Utility.XMLToObject(Of Order)("not xml"))
    End Sub

    <Fact>
    Public Sub ByteFile_WrittenAndReadBack()
        ' GetTempFileName creates an empty file, which the next call overwrites.
        Dim lcFile As String = Path.GetTempFileName()
        R_Utility.ConvertByteToFile(lcFile, New Byte() {1, 2, 3})
        Assert.Equal(New Byte() {1, 2, 3}, R_Utility.GetByteFromFile(lcFile))
        File.Delete(lcFile)
        ' ThrowsAny also accepts subclasses, so a FileNotFoundException passes.
        Assert.ThrowsAny(Of IOException)(Function() R_Utility.GetByteFromFile(lcFile))
    End Sub

    <Fact>
    Public Sub NullDate_AndAscii()
        Assert.Equal(New Date(1800, 1, 1), R_Utility.Const_NothingDate())
        ' A Date of Nothing (its default value) and the constant date both count as null.
        Assert.True(R_Utility.R_IsNullDate(Nothing))
        Assert.True(R_Utility.R_IsNullDate(New Date(1800, 1, 1)))
        Assert.False(R_Utility.R_IsNullDate(New Date(2026, 12, 16)))
        ' The check accepts spaces and the accented é but rejects the Japanese characters.
        Assert.True(R_Utility.R_IsAscii(" Café "))
        Assert.False(R_Utility.R_IsAscii("日本"))
    End Sub

    <Fact>
    Public Sub InstalledPrinters_ListTheQueue()
        ' Passes only on a machine with at least one printer installed.
        Assert.NotEmpty(R_Utility.R_GetInstalledPrinter())
    End Sub

    <Fact>
    Public Sub Encrypt_AndDecrypt_WithTheKeyInAnyCase()
        ' The key differs in case and surrounding spaces between the two calls, and the plaintext
        ' comes back without its outer spaces.
        Dim lcCipher As String = R_Utility.Encrypt(" secret text ", "MyKey")
        Assert.Matches("^[0-9A-F]+$", lcCipher)
        Assert.Equal("secret text", R_Utility.Decrypt(lcCipher, " mykey "))
        ' A wrong key raises an exception with this exact message, not a garbled result.
        Assert.Equal("Decrypt process Fail", Assert.ThrowsAny(Of Exception)(Function() R_Utility.Decrypt(lcCipher, "other")).Message)

        ' The passphrase keeps its spaces and is passed the same way to both calls.
        Assert.Equal("secret text", R_Utility.DecryptPbkdf2(R_Utility.EncryptPbkdf2("secret text", "  pass phrase "), "  pass phrase "))
    End Sub

    <Fact>
    Public Sub HashPassword_SameInputSameHash()
        Dim lcHash As String = R_Utility.HashPassword("password", "salt")
        ' 32 uppercase hex digits are 16 bytes; the hash is repeatable and changes with the salt.
        Assert.Matches("^[0-9A-F]{32}$", lcHash)
        Assert.Equal(lcHash, R_Utility.HashPassword("password", "salt"))
        Assert.NotEqual(lcHash, R_Utility.HashPassword("password", "pepper"))
    End Sub

    <Fact>
    Public Sub ProperBehavior_RefusesHere()
        ' The call is expected to throw in the test environment.
        Assert.ThrowsAny(Of Exception)(Sub() R_Utility._GetProperBehavior())
    End Sub
End Class
