''' <summary>
''' Enumeration of Serializer types supported by the library
''' </summary>
''' <remarks></remarks>
Public Enum eStreamSerializerType
  ''' <summary>
  ''' Lists only the formats whose writers can also build text in memory.
  ''' </summary>
  JSON
  XML
End Enum
