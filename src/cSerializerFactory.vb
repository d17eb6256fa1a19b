''' <summary>
''' Creates the reader or writer of a serializer type; the constructors of the streams are not public.
''' </summary>
Public Class cSerializerFactory

  ''' <summary>
  ''' Maps a stored ClassTypeTag to the type to create; False when the tag is unknown.
  ''' </summary>
  Public Delegate Function GetSerializedObjType(ByVal inClassTypeTag As Int32, ByRef outType As Type) As Boolean

  ''' <summary>
  ''' The reader of that format, opened on the file.
  ''' </summary>
  Public Shared Function CreateReadStream(ByVal inSerializerType As eSerializerType, ByVal inFileName As String) As cReadStream
    Select Case inSerializerType
      Case eSerializerType.JSON
        Return New Serializers.JSON.cReadStream_JSON(inFileName)
      Case eSerializerType.XML
        Return New Serializers.XML.cReadStream_XML(inFileName)
      Case eSerializerType.ZippedBinary
        Return New Serializers.ZippedBinary.cReadStream_ZippedBinary(inFileName)
      Case Else
        Return New Serializers.Binary.cReadStream_Binary(inFileName)
    End Select
  End Function

  ''' <summary>
  ''' The writer of that format, opened on the file.
  ''' </summary>
  Public Shared Function CreateWriteStream(ByVal inSerializerType As eSerializerType, ByVal inFileName As String, _
                                           ByVal inConvertFromUnits As ZENLELIX.Units.cUnitSet, _
                                           ByVal inConvertToUnits As ZENLELIX.Units.cUnitSet, _
                                           Optional ByVal inConvertUnits As Boolean = False) As cWriteStream
    Select Case inSerializerType
      Case eSerializerType.JSON
        Return New Serializers.JSON.cWriteStream_JSON(inFileName, inConvertFromUnits, inConvertToUnits, inConvertUnits)
      Case eSerializerType.XML
        Return New Serializers.XML.cWriteStream_XML(inFileName, inConvertFromUnits, inConvertToUnits, inConvertUnits)
      Case eSerializerType.ZippedBinary
        Return New Serializers.ZippedBinary.cWriteStream_ZippedBinary(inFileName, inConvertFromUnits, inConvertToUnits, inConvertUnits)
      Case Else
        Return New Serializers.Binary.cWriteStream_Binary(inFileName, inConvertFromUnits, inConvertToUnits, inConvertUnits)
    End Select
  End Function

  ''' <summary>
  ''' The writer of that format that builds its text in memory, in StringBuilder.
  ''' </summary>
  Public Shared Function CreateWriteStream(ByVal inSerializerType As eStreamSerializerType, _
                                           ByVal inConvertFromUnits As ZENLELIX.Units.cUnitSet, _
                                           ByVal inConvertToUnits As ZENLELIX.Units.cUnitSet, _
                                           Optional ByVal inConvertUnits As Boolean = False) As cWriteStream
    If inSerializerType = eStreamSerializerType.XML Then
      Return New Serializers.XML.cWriteStream_XML(inConvertFromUnits, inConvertToUnits, inConvertUnits)
    End If
    Return New Serializers.JSON.cWriteStream_JSON(inConvertFromUnits, inConvertToUnits, inConvertUnits)
  End Function

End Class
