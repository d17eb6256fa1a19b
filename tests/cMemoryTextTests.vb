''' <summary>
''' JSON and XML text built in memory by the factory's stream writers.
''' </summary>
Public Class cMemoryTextTests

  ''' <summary>
  ''' After Close, the StringBuilder must parse as one JSON object. After ClearMemoryStream and a
  ''' second Close, only the new Other property may remain, with no Name or Count.
  ''' </summary>
  <Fact>
  Public Sub JsonTextHoldsTheValuesAndClearStartsANewText()
    Dim writer As cWriteStream = cSerializerFactory.CreateWriteStream(eStreamSerializerType.JSON, New cUnitSet, New cUnitSet)
    writer.Write("Name", "Pump")
    writer.Write("Count", 3)
    writer.Close()
    Dim root = Newtonsoft.Json.Linq.JObject.Parse(writer.StringBuilder.ToString())
    Assert.Equal("Pump", root.Value(Of String)("Name"))
    Assert.Equal(3, root.Value(Of Integer)("Count"))

    writer.ClearMemoryStream()
    writer.Write("Other", 1)
    writer.Close()
    root = Newtonsoft.Json.Linq.JObject.Parse(writer.StringBuilder.ToString())
    Assert.Equal({"Other"}, root.Properties().Select(Function(p) p.Name))
  End Sub

  ''' <summary>
  ''' The text must have a single PlantModel root with one child element per written name. The
  ''' Integer 3 must appear as the text "3".
  ''' </summary>
  <Fact>
  Public Sub XmlTextIsOneBaseElementHoldingTheValues()
    Dim writer As cWriteStream = cSerializerFactory.CreateWriteStream(eStreamSerializerType.XML, New cUnitSet, New cUnitSet)
    writer.Write("Name", "Pump")
    writer.Write("Count", 3)
    writer.Close()
    Dim root As XElement = XElement.Parse(writer.StringBuilder.ToString())
    Assert.Equal("PlantModel", root.Name.LocalName)
    Assert.Equal("Pump", root.Element("Name").Value)
    Assert.Equal("3", root.Element("Count").Value)
  End Sub

End Class
