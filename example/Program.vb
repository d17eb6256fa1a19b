''' <summary>
''' Writes a pump to a file in the format named, reads it back through cSerializerFactory and prints
''' what it read; for JSON and XML it also prints the same pump as text built in memory.
''' </summary>
Module mProgram

  ''' <summary>
  ''' A caller's own type: a name, a length in Length units and a list of numbers.
  ''' </summary>
  Public Class cPump
    Implements iSerializableObj

    Public Name As String
    Public Length As Double
    Public Readings As List(Of Double)

    Public Sub Deserialize(ByVal stream As cReadStream) Implements iSerializableObj.Deserialize
      stream.Read("Name", Me.Name)
      stream.Read("Length", Me.Length, eDisplayUnitType.Length)
      stream.Read("Readings", Me.Readings, eDisplayUnitType.Unitless)
    End Sub

    Public Sub Serialize(ByVal stream As cWriteStream) Implements iSerializableObj.Serialize
      stream.Write("Name", Me.Name)
      stream.Write("Length", Me.Length, eDisplayUnitType.Length)
      stream.Write("Readings", Me.Readings, eDisplayUnitType.Unitless)
    End Sub

    Public ReadOnly Property ClassTypeTag As Integer Implements iSerializableObj.ClassTypeTag
      Get
        Return 1
      End Get
    End Property

  End Class

  Private Function GetPumpType(ByVal inClassTypeTag As Int32, ByRef outType As Type) As Boolean
    outType = GetType(cPump)
    Return inClassTypeTag = 1
  End Function

  Public Function Main(ByVal args() As String) As Integer
    Dim format As eSerializerType
    If args.Length <> 2 OrElse Not [Enum].TryParse(args(0), True, format) Then
      Console.Error.WriteLine("usage: FORMAT FILE, where FORMAT is Binary, JSON, XML or ZippedBinary")
      Return 2
    End If
    Dim pump As New cPump With {.Name = "Feed pump", .Length = 1.25, .Readings = New List(Of Double) From {3.5, 4, 4.25}}

    Dim writer As cWriteStream = cSerializerFactory.CreateWriteStream(format, args(1), New cUnitSet, New cUnitSet)
    writer.WriteObj("Pump", pump)
    writer.Close()

    Dim readBack As cPump = Nothing
    Dim reader As cReadStream = cSerializerFactory.CreateReadStream(format, args(1))
    reader.ReadObj("Pump", AddressOf GetPumpType, readBack)
    reader.Close()
    Console.WriteLine("Read from {0} file {1}: {2}, length {3}, readings {4}", format, args(1), _
                      readBack.Name, readBack.Length, String.Join(", ", readBack.Readings))

    If format = eSerializerType.JSON OrElse format = eSerializerType.XML Then
      Dim memory As cWriteStream = cSerializerFactory.CreateWriteStream( _
        If(format = eSerializerType.XML, eStreamSerializerType.XML, eStreamSerializerType.JSON), New cUnitSet, New cUnitSet)
      memory.WriteObj("Pump", pump)
      memory.Close()
      Console.WriteLine("The same pump as {0} text in memory:", format)
      Console.WriteLine(memory.StringBuilder.ToString())
    End If
    Return 0
  End Function

End Module
