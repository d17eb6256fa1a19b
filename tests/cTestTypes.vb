''' <summary>
''' What the tests share: the round trip through a file, a second unit set and the object types.
''' </summary>
Public Module mStreams

  ''' <summary>
  ''' Writes through the factory's file writer of a format, then reads the file back through its reader.
  ''' </summary>
  Public Sub RoundTrip(ByVal inType As eSerializerType, _
                       ByVal inWrite As Action(Of cWriteStream), _
                       ByVal inRead As Action(Of cReadStream), _
                       Optional ByVal inNullFlags As Boolean = True, _
                       Optional ByVal inConvertToUnits As cUnitSet = Nothing)
    ' GetTempFileName creates an empty file. The Finally deletes it even when writing, reading or
    ' a lambda throws.
    Dim fileName As String = Path.GetTempFileName()
    Try
      ' Without inConvertToUnits, both unit sets are fresh, with every factor 1, and conversion is
      ' off. With it, the writer converts from a fresh set into that set.
      Dim writer As cWriteStream = cSerializerFactory.CreateWriteStream(inType, fileName, New cUnitSet, _
                                     If(inConvertToUnits, New cUnitSet), inConvertToUnits IsNot Nothing)
      ' Writer and reader get the same setting, each before its first value, so both sides follow
      ' the same rule for Nothing.
      writer.SerializeNullFlags = inNullFlags
      inWrite(writer)
      ' The writer is closed before the reader opens the same file.
      writer.Close()
      Dim reader As cReadStream = cSerializerFactory.CreateReadStream(inType, fileName)
      reader.SerializeNullFlags = inNullFlags
      inRead(reader)
      reader.Close()
    Finally
      File.Delete(fileName)
    End Try
  End Sub

  ''' <summary>
  ''' Millimetres for lengths and half units for forces.
  ''' </summary>
  Public Function OtherUnits() As cUnitSet
    ' Factors scale from the internal unit, so a length of 2.5 becomes 2500 and a force of 3
    ' becomes 1.5. Unit types that are not set keep the factor 1.
    Dim units As New cUnitSet
    units.Factor(eDisplayUnitType.Length) = 1000
    units.Factor(eDisplayUnitType.Force) = 0.5
    Return units
  End Function

  ''' <summary>
  ''' Each case matches the ClassTypeTag of cPump or cValve. Any other tag returns False and leaves
  ''' outType untouched.
  ''' </summary>
  Public Function GetEquipmentType(ByVal inClassTypeTag As Int32, ByRef outType As Type) As Boolean
    Select Case inClassTypeTag
      Case 1
        outType = GetType(cPump)
      Case 2
        outType = GetType(cValve)
      Case Else
        Return False
    End Select
    Return True
  End Function

End Module

''' <summary>
''' Its ClassTypeTag is 0, and it is read with Read rather than ReadObj, so no type delegate is ever
''' asked about that tag.
''' </summary>
Public Structure sPoint
  Implements iSerializableObj

  Public Name As String
  Public X As Double

  Public Sub Deserialize(ByVal stream As cReadStream) Implements iSerializableObj.Deserialize
    stream.Read("Name", Me.Name)
    stream.Read("X", Me.X, eDisplayUnitType.Length)
  End Sub

  Public Sub Serialize(ByVal stream As cWriteStream) Implements iSerializableObj.Serialize
    stream.Write("Name", Me.Name)
    stream.Write("X", Me.X, eDisplayUnitType.Length)
  End Sub

  Public ReadOnly Property ClassTypeTag As Integer Implements iSerializableObj.ClassTypeTag
    Get
      Return 0
    End Get
  End Property

End Structure

''' <summary>
''' The base class writes and reads Name. Both subclasses call MyBase first, so both sides keep the
''' fields in the same order.
''' </summary>
Public MustInherit Class cEquipment
  Implements iSerializableObj

  Public Name As String

  Public Overridable Sub Deserialize(ByVal stream As cReadStream) Implements iSerializableObj.Deserialize
    stream.Read("Name", Me.Name)
  End Sub

  Public Overridable Sub Serialize(ByVal stream As cWriteStream) Implements iSerializableObj.Serialize
    stream.Write("Name", Me.Name)
  End Sub

  ''' <summary>
  ''' Each subclass returns the tag that GetEquipmentType maps back to that subclass.
  ''' </summary>
  Public MustOverride ReadOnly Property ClassTypeTag As Integer Implements iSerializableObj.ClassTypeTag

End Class

Public Class cPump
  Inherits cEquipment

  Public Flow As Double

  Public Overrides Sub Deserialize(ByVal stream As cReadStream)
    MyBase.Deserialize(stream)
    stream.Read("Flow", Me.Flow, eDisplayUnitType.Unitless)
  End Sub

  Public Overrides Sub Serialize(ByVal stream As cWriteStream)
    MyBase.Serialize(stream)
    stream.Write("Flow", Me.Flow, eDisplayUnitType.Unitless)
  End Sub

  Public Overrides ReadOnly Property ClassTypeTag As Integer
    Get
      Return 1
    End Get
  End Property

End Class

Public Class cValve
  Inherits cEquipment

  Public IsOpen As Boolean

  Public Overrides Sub Deserialize(ByVal stream As cReadStream)
    MyBase.Deserialize(stream)
    stream.Read("IsOpen", Me.IsOpen)
  End Sub

  Public Overrides Sub Serialize(ByVal stream As cWriteStream)
    MyBase.Serialize(stream)
    stream.Write("IsOpen", Me.IsOpen)
  End Sub

  Public Overrides ReadOnly Property ClassTypeTag As Integer
    Get
      Return 2
    End Get
  End Property

End Class

Public Enum eColor
  Red
  ''' <summary>
  ''' The attribute gives Green a second name, Verde, which ReadEnumStr also accepts.
  ''' </summary>
  <ZENLELIX.FileOps.cEnumObfuscation("Verde")> Green
  Blue
End Enum
