''' <summary>
''' Serialize and Deserialize must use the same order and tags. The binary and JSON readers go by
''' position alone and never check a tag.
''' </summary>
Public Interface iSerializableObj
  ''' <summary>
  ''' Retrieve all data from the serialization stream object
  ''' </summary>
  ''' <param name="stream"></param>
  ''' <remarks></remarks>
  Sub Deserialize(ByVal stream As cReadStream)
  ''' <summary>
  ''' Serialize all required data to the serialization stream object
  ''' </summary>
  ''' <param name="stream"></param>
  ''' <remarks></remarks>
  Sub Serialize(ByVal stream As cWriteStream)
  ''' <summary>
  ''' classtype of this object
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>Used to identify the object as the Deserialized thing is read since most serialization is tag/value pairs and you don't know what's next in the stream</remarks>
  ReadOnly Property ClassTypeTag() As Integer
End Interface
