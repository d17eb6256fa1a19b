''' <summary>
''' Enums, null flags and unit conversion, which every format shares.
''' </summary>
Public Class cRulesTests

  ''' <summary>
  ''' Unknown is written as a plain Int32 99, which eColor does not define. The test expects Red,
  ''' the member at 0, rather than the starting Blue.
  ''' </summary>
  <Fact>
  Public Sub EnumsRoundTripAndAnUndefinedValueGivesTheFirstMember()
    Dim one As eColor, many As List(Of eColor) = Nothing, unknown As eColor = eColor.Blue
    RoundTrip(eSerializerType.Binary,
      Sub(w)
        w.WriteEnum("One", eColor.Blue)
        w.WriteEnum("Many", New List(Of eColor) From {eColor.Green, eColor.Blue})
        w.Write("Unknown", 99)
      End Sub,
      Sub(r)
        r.ReadEnum("One", one)
        r.ReadEnum("Many", many)
        r.ReadEnum("Unknown", unknown)
      End Sub)
    Assert.Equal(eColor.Blue, one)
    Assert.Equal({eColor.Green, eColor.Blue}, many)
    Assert.Equal(eColor.Red, unknown)
  End Sub

  ''' <summary>
  ''' ReadEnumStr accepts a member name, the other name given by the attribute on Green, or a number
  ''' as text ("2" is Blue). For the unknown "Purple", the variable starts as Green and is expected
  ''' to stay Green, not become Red.
  ''' </summary>
  <Fact>
  Public Sub EnumStringsAreReadByNameOtherNameAndNumber()
    Dim byName As eColor, byOtherName As eColor, byNumber As eColor, unknown As eColor = eColor.Green
    RoundTrip(eSerializerType.JSON,
      Sub(w)
        w.Write("ByName", "Blue")
        w.Write("ByOtherName", "Verde")
        w.Write("ByNumber", "2")
        w.Write("Unknown", "Purple")
      End Sub,
      Sub(r)
        r.ReadEnumStr("ByName", byName)
        r.ReadEnumStr("ByOtherName", byOtherName)
        r.ReadEnumStr("ByNumber", byNumber)
        r.ReadEnumStr("Unknown", unknown)
      End Sub)
    Assert.Equal(eColor.Blue, byName)
    Assert.Equal(eColor.Green, byOtherName)
    Assert.Equal(eColor.Blue, byNumber)
    Assert.Equal(eColor.Green, unknown)
  End Sub

  ''' <summary>
  ''' Null flags are on by default in RoundTrip. The targets start with values, yet Nothing for a
  ''' String, a List and an empty Nullable must each read back as Nothing. After, written next, must
  ''' still read 7.
  ''' </summary>
  <Fact>
  Public Sub NullFlagsOnReadNothingBack()
    Dim name As String = "x", list As New List(Of Int32), maybe As Int32? = 1, after As Int32
    RoundTrip(eSerializerType.Binary,
      Sub(w)
        w.Write("Name", CStr(Nothing))
        w.Write("List", CType(Nothing, List(Of Int32)))
        w.Write("Maybe", New Int32?())
        w.Write("After", 7)
      End Sub,
      Sub(r)
        r.Read("Name", name)
        r.Read("List", list)
        r.Read("Maybe", maybe)
        r.Read("After", after)
      End Sub)
    Assert.Null(name)
    Assert.Null(list)
    Assert.Null(maybe)
    Assert.Equal(7, after)
  End Sub

  ''' <summary>
  ''' With null flags off, a filled list, an empty list, and a Nullable with and without a value
  ''' must still come back. The reader stays in step, so After reads 7.
  ''' </summary>
  <Fact>
  Public Sub NullFlagsOffKeepValuesInLine()
    Dim name As String = Nothing, list As List(Of Int32) = Nothing, emptyList As List(Of Int32) = Nothing
    Dim some As Int32?, none As Int32? = 1, after As Int32
    RoundTrip(eSerializerType.Binary,
      Sub(w)
        w.Write("Name", "a")
        w.Write("List", New List(Of Int32) From {1, 2})
        w.Write("EmptyList", New List(Of Int32))
        w.Write("Some", New Int32?(5))
        w.Write("None", New Int32?())
        w.Write("After", 7)
      End Sub,
      Sub(r)
        r.Read("Name", name)
        r.Read("List", list)
        r.Read("EmptyList", emptyList)
        r.Read("Some", some)
        r.Read("None", none)
        r.Read("After", after)
      End Sub, False)
    Assert.Equal("a", name)
    Assert.Equal({1, 2}, list)
    Assert.Empty(emptyList)
    Assert.Equal(5, some)
    Assert.Null(none)
    Assert.Equal(7, after)
  End Sub

  ''' <summary>
  ''' The target unit set turns conversion on in the writer only. OtherUnits stores 2.5 as 2500,
  ''' 1.5F as 1500 and the force 3.0 as 1.5. The reads expect those stored numbers.
  ''' </summary>
  <Fact>
  Public Sub WriterWithConvertUnitsStoresConvertedValues()
    Dim length As Double, width As Single, force As Double
    RoundTrip(eSerializerType.XML,
      Sub(w)
        w.Write("Length", 2.5, eDisplayUnitType.Length)
        w.Write("Width", 1.5F, eDisplayUnitType.Length)
        w.Write("Force", 3.0, eDisplayUnitType.Force)
      End Sub,
      Sub(r)
        r.Read("Length", length, eDisplayUnitType.Length)
        r.Read("Width", width, eDisplayUnitType.Length)
        r.Read("Force", force, eDisplayUnitType.Force)
      End Sub, inConvertToUnits:=OtherUnits())
    Assert.Equal(2500.0, length)
    Assert.Equal(1500.0F, width)
    Assert.Equal(1.5, force)
  End Sub

  ''' <summary>
  ''' Here the writer stores plain values and the reader converts them. 2.5 becomes 2500. In the
  ''' curve, the Length key 2 becomes 2000 and the Force value 10 becomes 5.
  ''' </summary>
  <Fact>
  Public Sub ReaderWithConvertUnitsConvertsKeyAndValueByTheirOwnUnitTypes()
    Dim length As Double, curve As SortedList(Of Double, Double) = Nothing
    RoundTrip(eSerializerType.JSON,
      Sub(w)
        w.Write("Length", 2.5, eDisplayUnitType.Length)
        w.Write("Curve", New SortedList(Of Double, Double) From {{2, 10}}, eDisplayUnitType.Length, eDisplayUnitType.Force)
      End Sub,
      Sub(r)
        ' Called before any Read, so all of the reads in this test use these unit sets.
        r.UpdateUnitSettings(New cUnitSet, OtherUnits())
        r.ConvertUnits = True
        r.Read("Length", length, eDisplayUnitType.Length)
        r.Read("Curve", curve, eDisplayUnitType.Length, eDisplayUnitType.Force)
      End Sub)
    Assert.Equal(2500.0, length)
    Assert.Equal(5.0, curve(2000))
  End Sub

End Class
