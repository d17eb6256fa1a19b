Imports System.IO

Namespace Serializers.Binary
  ''' <summary>
  ''' Reads values back in the order the binary writer stored them. The file holds no tags, so the
  ''' sequence of ReadValue calls is the only description of the layout.
  ''' </summary>
  Public Class cReadStream_Binary
    Inherits cReadStream

    Protected m_FileStream As FileStream
    Protected m_Reader As BinaryReader

#Region "constructors"
    Protected Sub New()
      'force creation through NEW
    End Sub

    Friend Sub New(ByVal inFileName As String)

      ' Loading never converts units: the flag is off and both unit sets are defaults, so values
      ' come back as stored.
      Me.m_ConvertToDisplayUnits = False
      Me.InitializeUnitController(New ZENLELIX.Units.cUnitSet, New ZENLELIX.Units.cUnitSet)
      Me.m_FileName = inFileName
      Me.Open()

    End Sub

#End Region

    ''' <summary>
    ''' Opens a binary file for reading
    ''' </summary>
    ''' <returns>true if successful</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      ' FileMode.Open needs an existing file; a missing file raises an exception instead of
      ' returning False.
      Me.m_FileStream = File.Open(Me.m_FileName, FileMode.Open, FileAccess.Read)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      Me.m_Reader = New BinaryReader(Me.m_FileStream)
      If Me.m_Reader Is Nothing Then

        Return False

      End If

      Return True

    End Function

    ''' <summary>
    ''' Close the binary file reader
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      If Not Me.m_Reader Is Nothing Then

        Me.m_Reader.Close()
        Me.m_Reader.Dispose()
        Me.m_Reader = Nothing

      End If

      If Not Me.m_FileStream Is Nothing Then

        Me.m_FileStream.Close()
        Me.m_FileStream.Dispose()
        Me.m_FileStream = Nothing

      End If

    End Sub

    Protected Overrides Sub ReadStart(ByVal inTag As String)

      'no start tag needed for binary file

    End Sub

    Protected Overrides Sub ReadEnd(ByVal inTag As String)

      'no end tag needed for binary file

    End Sub

    ''' <summary>
    ''' Read a specified number of bytes from the binary file
    ''' </summary>
    ''' <param name="inNumBytes">number of bytes to read</param>
    ''' <param name="outValue">returns the array contents converted to a string</param>
    ''' <remarks>this function is to allow users of the object to add a header to the output file</remarks>
    Public Sub Read(ByVal inNumBytes As Integer, ByRef outValue As String)

      ' The upper bound is inclusive, so for inNumBytes = 4 this gives indices 0 to 3, which is
      ' four bytes.
      Dim bytes(inNumBytes - 1) As Byte

      ' Reads from m_FileStream directly, not through m_Reader, and no length prefix is read
      ' first.
      Dim bytesRead As Integer = Me.m_FileStream.Read(bytes, 0, inNumBytes)

      ' A short read near the end of the file gives an empty string rather than partial text.
      If bytesRead = inNumBytes Then

        outValue = Me.ByteArraytoStr(bytes)

      Else

        outValue = ""

      End If

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Boolean)

      outValue = Me.m_Reader.ReadBoolean

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Char)

      outValue = Me.m_Reader.ReadChar

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As String)

      ' BinaryReader.ReadString expects the length prefix that BinaryWriter.Write(String) puts in
      ' front of the text.
      outValue = Me.m_Reader.ReadString

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int16)

      outValue = Me.m_Reader.ReadInt16

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Single = Me.m_Reader.ReadSingle

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int32)

      outValue = Me.m_Reader.ReadInt32

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Double = Me.m_Reader.ReadDouble

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int64)

      outValue = Me.m_Reader.ReadInt64

    End Sub

  End Class

End Namespace
