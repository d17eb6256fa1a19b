''' <summary>
''' Files written and read back through cSerializerFactory, in each format.
''' </summary>
Public Class cFormatTests

  ''' <summary>
  ''' Runs once for each format. Every value is read back under the name it was written with, in the
  ''' same order. The Single, Double and array reads also use the same unit type. RoundTrip gets no
  ''' target unit set here, so the numbers must come back exactly.
  ''' </summary>
  <Theory>
  <InlineData(eSerializerType.Binary)>
  <InlineData(eSerializerType.JSON)>
  <InlineData(eSerializerType.XML)>
  <InlineData(eSerializerType.ZippedBinary)>
  Public Sub ValuesRoundTrip(ByVal inType As eSerializerType)
    Dim flag As Boolean, letter As Char, name As String = Nothing, empty As String = Nothing
    Dim blank As String = Nothing, stamp As String = Nothing
    Dim shortValue As Int16, intValue As Int32, longValue As Int64, singleValue As Single, doubleValue As Double
    ' none starts at 5, so Assert.Null shows that the read replaced it with Nothing rather than
    ' leaving it alone.
    Dim some As Int32?, none As Int32? = 5
    Dim ticks As List(Of Int64) = Nothing, values As Double() = Nothing, names As Dictionary(Of Integer, String) = Nothing
    ' A culture that writes a decimal comma and a U+2212 minus sign.
    Dim culture As CultureInfo = CultureInfo.CurrentCulture
    ' Both lambdas run under sv-SE. The Finally restores the caller's culture even when RoundTrip
    ' throws.
    CultureInfo.CurrentCulture = New CultureInfo("sv-SE")
    Try
      RoundTrip(inType,
        Sub(w)
          w.Write("Flag", True)
          w.Write("Letter", "Z"c)
          ' Angle brackets, an ampersand and double quotes must come back as the same text.
          w.Write("Name", "Pump <1> & ""A""")
          ' An empty string and a string of two spaces must come back as themselves, not as
          ' Nothing and not trimmed.
          w.Write("Empty", "")
          w.Write("Blank", "  ")
          ' The target is a String and the assert compares the exact text, so the value must come
          ' back exactly as it was written.
          w.Write("Stamp", "2026-12-16T10:00:00")
          w.Write("Short", CShort(-12))
          w.Write("Int", 123456)
          ' Int64.MaxValue has more digits than a Double holds exactly, so a value passed through
          ' a Double would fail the exact assert.
          w.Write("Long", Int64.MaxValue)
          ' 2.1F and 0.1 have no exact binary form. The exact asserts need each format to give
          ' back the identical Single and Double.
          w.Write("Single", 2.1F, eDisplayUnitType.Length)
          w.Write("Double", 0.1, eDisplayUnitType.Length)
          w.Write("Some", New Int32?(7))
          w.Write("None", New Int32?())
          w.Write("Ticks", New List(Of Int64) From {638700000000000000, -1})
          w.Write("Values", New Double() {1.5, -2.25}, eDisplayUnitType.Force)
          w.Write("Names", New Dictionary(Of Integer, String) From {{3, "c"}, {1, "a"}})
        End Sub,
        Sub(r)
          r.Read("Flag", flag)
          r.Read("Letter", letter)
          r.Read("Name", name)
          r.Read("Empty", empty)
          r.Read("Blank", blank)
          r.Read("Stamp", stamp)
          r.Read("Short", shortValue)
          r.Read("Int", intValue)
          r.Read("Long", longValue)
          r.Read("Single", singleValue, eDisplayUnitType.Length)
          r.Read("Double", doubleValue, eDisplayUnitType.Length)
          r.Read("Some", some)
          r.Read("None", none)
          r.Read("Ticks", ticks)
          r.Read("Values", values, eDisplayUnitType.Force)
          r.Read("Names", names)
        End Sub)
    Finally
      CultureInfo.CurrentCulture = culture
    End Try
    Assert.True(flag)
    Assert.Equal("Z"c, letter)
    Assert.Equal("Pump <1> & ""A""", name)
    Assert.Equal("", empty)
    Assert.Equal("  ", blank)
    Assert.Equal("2026-12-16T10:00:00", stamp)
    Assert.Equal(CShort(-12), shortValue)
    Assert.Equal(123456, intValue)
    Assert.Equal(Int64.MaxValue, longValue)
    Assert.Equal(2.1F, singleValue)
    Assert.Equal(0.1, doubleValue)
    Assert.Equal(7, some)
    Assert.Null(none)
    Assert.Equal(New Int64() {638700000000000000, -1}, ticks)
    Assert.Equal(New Double() {1.5, -2.25}, values)
    Assert.Equal(New Dictionary(Of Integer, String) From {{3, "c"}, {1, "a"}}, names)
  End Sub

  ''' <summary>
  ''' Only the two binary formats are tested, because both streams are cast to the Binary classes.
  ''' CType throws InvalidCastException for any other stream class.
  ''' </summary>
  <Theory>
  <InlineData(eSerializerType.Binary)>
  <InlineData(eSerializerType.ZippedBinary)>
  Public Sub BinaryHeaderIsReadBeforeTheValues(ByVal inType As eSerializerType)
    Dim header As String = Nothing, count As Int32
    RoundTrip(inType,
      Sub(w)
        ' The one-argument Write stores the text with no name. The reader takes exactly 4
        ' characters before reading Count, so both sides must agree on the header length.
        CType(w, Serializers.Binary.cWriteStream_Binary).Write("ZLX1")
        w.Write("Count", 42)
      End Sub,
      Sub(r)
        CType(r, Serializers.Binary.cReadStream_Binary).Read(4, header)
        r.Read("Count", count)
      End Sub)
    Assert.Equal("ZLX1", header)
    Assert.Equal(42, count)
  End Sub

  ''' <summary>
  ''' A structure must come back as a single value, as list items and as dictionary values.
  ''' </summary>
  <Theory>
  <InlineData(eSerializerType.Binary)>
  <InlineData(eSerializerType.JSON)>
  <InlineData(eSerializerType.XML)>
  <InlineData(eSerializerType.ZippedBinary)>
  Public Sub StructuresRoundTripSingleInAListAndInADictionary(ByVal inType As eSerializerType)
    Dim point As New sPoint, points As List(Of sPoint) = Nothing, byKey As Dictionary(Of Integer, sPoint) = Nothing
    RoundTrip(inType,
      Sub(w)
        w.Write("Point", New sPoint With {.Name = "A", .X = 1.5})
        w.Write("Points", New List(Of sPoint) From {New sPoint With {.Name = "B", .X = 2}, New sPoint With {.Name = "C", .X = 3}})
        w.Write("ByKey", New Dictionary(Of Integer, sPoint) From {{7, New sPoint With {.Name = "D", .X = 4}}})
      End Sub,
      Sub(r)
        r.Read("Point", point)
        r.Read("Points", points)
        r.Read("ByKey", byKey)
      End Sub)
    ' Structure equality compares Name and X field by field.
    Assert.Equal(New sPoint With {.Name = "A", .X = 1.5}, point)
    Assert.Equal({"B", "C"}, points.Select(Function(p) p.Name))
    Assert.Equal(3.0, points(1).X)
    Assert.Equal("D", byKey(7).Name)
  End Sub

  ''' <summary>
  ''' Objects are written through the base type cEquipment. GetEquipmentType maps tag 1 to cPump and
  ''' tag 2 to cValve. Assert.IsType fails if an item comes back as the wrong subclass.
  ''' </summary>
  <Theory>
  <InlineData(eSerializerType.Binary)>
  <InlineData(eSerializerType.JSON)>
  <InlineData(eSerializerType.XML)>
  <InlineData(eSerializerType.ZippedBinary)>
  Public Sub ObjectsComeBackAsTheirOwnTypes(ByVal inType As eSerializerType)
    Dim main As cEquipment = Nothing, items As List(Of cEquipment) = Nothing
    RoundTrip(inType,
      Sub(w)
        ' Of cEquipment makes the declared type the base class, not cPump.
        w.WriteObj(Of cEquipment)("Main", New cPump With {.Name = "P1", .Flow = 12.5})
        w.WriteObj("Items", New List(Of cEquipment) From {New cValve With {.Name = "V1", .IsOpen = True}, New cPump With {.Name = "P2", .Flow = 3}})
      End Sub,
      Sub(r)
        r.ReadObj("Main", AddressOf GetEquipmentType, main)
        r.ReadObj("Items", AddressOf GetEquipmentType, items)
      End Sub)
    Assert.Equal(12.5, Assert.IsType(Of cPump)(main).Flow)
    Assert.True(Assert.IsType(Of cValve)(items(0)).IsOpen)
    Assert.Equal("P2", Assert.IsType(Of cPump)(items(1)).Name)
  End Sub

  ''' <summary>
  ''' Runs with null flags on and off in each format. The Nothing in the middle must stay at index 1
  ''' and the list must keep 3 items. After must still read 9, which shows the reader stays in step
  ''' past the missing object.
  ''' </summary>
  <Theory>
  <InlineData(eSerializerType.Binary, True)>
  <InlineData(eSerializerType.Binary, False)>
  <InlineData(eSerializerType.JSON, True)>
  <InlineData(eSerializerType.JSON, False)>
  <InlineData(eSerializerType.XML, True)>
  <InlineData(eSerializerType.XML, False)>
  <InlineData(eSerializerType.ZippedBinary, True)>
  <InlineData(eSerializerType.ZippedBinary, False)>
  Public Sub NothingObjectKeepsItsSlot(ByVal inType As eSerializerType, ByVal inNullFlags As Boolean)
    Dim items As List(Of cEquipment) = Nothing, after As Int32
    RoundTrip(inType,
      Sub(w)
        w.WriteObj("Items", New List(Of cEquipment) From {New cPump With {.Name = "P1"}, Nothing, New cValve With {.Name = "V1"}})
        w.Write("After", 9)
      End Sub,
      Sub(r)
        r.ReadObj("Items", AddressOf GetEquipmentType, items)
        r.Read("After", after)
      End Sub, inNullFlags)
    Assert.Equal(3, items.Count)
    Assert.Equal("P1", items(0).Name)
    Assert.Null(items(1))
    Assert.Equal("V1", items(2).Name)
    Assert.Equal(9, after)
  End Sub

End Class
