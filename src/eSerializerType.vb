''' <summary>
''' Enumeration of Serializer types supported by the library
''' </summary>
''' <remarks></remarks>
Public Enum eSerializerType
  ''' <summary>
  ''' Binary and ZippedBinary use the same value layout; the only difference is gzip compression.
  ''' </summary>
  Binary
  JSON
  XML
  ZippedBinary
End Enum
