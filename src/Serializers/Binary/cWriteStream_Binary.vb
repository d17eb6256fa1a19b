Imports System.IO

Namespace Serializers.Binary
  ''' <summary>
  ''' Implements a cWriteStream to Serialize data to a binary file
  ''' </summary>
  Public Class cWriteStream_Binary
    Inherits cWriteStream

    Protected m_Writer As BinaryWriter
    Protected m_FileStream As FileStream

#Region "constructors"
    Protected Sub New()
      'force creation through NEW
    End Sub

    ''' <summary>
    ''' Open runs from the constructor, so the file is created as soon as the object exists.
    ''' </summary>
    Friend Sub New(ByVal inFileName As String, _
                   ByVal inConvertFromUnits As ZENLELIX.Units.cUnitSet, _
                   ByVal inConvertToUnits As ZENLELIX.Units.cUnitSet, _
                   Optional ByVal inConvertUnits As Boolean = False)

      Me.InitializeUnitController(inConvertFromUnits, inConvertToUnits)

      Me.m_FileName = inFileName
      Me.m_ConvertToDisplayUnits = inConvertUnits

      Me.Open()

    End Sub

#End Region

    ''' <summary>
    ''' Open a binary file for writing
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      ' FileMode.Create overwrites an existing file of the same name.
      Me.m_FileStream = File.Open(Me.m_FileName, FileMode.Create, FileAccess.Write)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      Me.m_Writer = New BinaryWriter(Me.m_FileStream)
      If Me.m_Writer Is Nothing Then

        Return False

      End If

      Return True

    End Function

    ''' <summary>
    ''' Close the binary file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      If Not Me.m_Writer Is Nothing Then

        Me.m_Writer.Close()
        Me.m_Writer.Dispose()
        Me.m_Writer = Nothing

      End If

      If Not Me.m_FileStream Is Nothing Then

        Me.m_FileStream.Close()
        Me.m_FileStream.Dispose()
        Me.m_FileStream = Nothing

      End If

    End Sub

    ''' <summary>
    ''' Binary output has no structure markers, so nesting exists only in the order the reader calls
    ''' its reads.
    ''' </summary>
    Protected Overrides Sub WriteStart(ByVal inTag As String)

      'no start tag needed for binary file

    End Sub

    Protected Overrides Sub WriteEnd(ByVal inTag As String)

      'no end tag needed for binary file

    End Sub

    ''' <summary>
    ''' Write the contents of a string to a binary file
    ''' </summary>
    ''' <param name="inMessage"></param>
    ''' <remarks>this function is to allow users of the object to add a header to the output file</remarks>
    Public Sub Write(ByVal inMessage As String)

      ' The header is written as raw bytes with no length prefix, so the reader must know its byte
      ' count to use Read(inNumBytes, ...).
      Dim ary() As Byte = Me.StrToByteArray(inMessage)

      ' Goes to m_FileStream directly. To stay at the start of the file, it has to come before any
      ' WriteValue call.
      Me.m_FileStream.Write(ary, 0, ary.Length)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Boolean)

      Me.m_Writer.Write(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Char)

      Me.m_Writer.Write(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As String)

      ' BinaryWriter puts the encoded length in front of the string, which ReadString on the
      ' reading side relies on.
      Me.m_Writer.Write(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int16)

      Me.m_Writer.Write(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Single = inValue

      ' With conversion on, the file holds the converted number. The binary reader's constructor
      ' leaves conversion off, so it reads that number unchanged.
      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      Me.m_Writer.Write(tmp)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int32)

      Me.m_Writer.Write(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Double = inValue

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      Me.m_Writer.Write(tmp)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int64)

      Me.m_Writer.Write(inValue)

    End Sub

  End Class

End Namespace
