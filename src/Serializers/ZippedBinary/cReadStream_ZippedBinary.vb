' Reads the same binary layout as the plain binary reader, but from a gzip-compressed file. Open
' stacks a GZipStream in decompress mode between the file and the BinaryReader, so every inherited
' ReadValue sees decompressed bytes. Close releases the three layers from the top down.
Imports System.IO
Imports System.IO.Compression
Imports ZENLELIX.Serializer.Serializers.Binary

Namespace Serializers.ZippedBinary
  Public Class cReadStream_ZippedBinary
    Inherits cReadStream_Binary

    Private m_CompressionStream As GZipStream

#Region "constructors"
    Private Sub New()
      'force creation through NEW
    End Sub

    ''' <summary>
    ''' This constructor chains to the base's empty Protected New, not to its file-name constructor,
    ''' so the file is opened once, by the overriding Open below.
    ''' </summary>
    Friend Sub New(ByVal inFileName As String)

      Me.m_ConvertToDisplayUnits = False
      Me.InitializeUnitController(New ZENLELIX.Units.cUnitSet, New ZENLELIX.Units.cUnitSet)
      Me.m_FileName = inFileName
      Me.Open()

    End Sub

#End Region

    ''' <summary>
    ''' Open a compressed binary file for reading
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      Me.m_FileStream = New FileStream(Me.m_FileName, FileMode.Open, FileAccess.Read)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      ' Decompression happens as the BinaryReader pulls bytes, so a file that is not gzip data
      ' fails on the first read, not here.
      Me.m_CompressionStream = New GZipStream(Me.m_FileStream, CompressionMode.Decompress)

      If Me.m_CompressionStream Is Nothing Then

        Return False

      End If

      Me.m_Reader = New BinaryReader(Me.m_CompressionStream)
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

      If Not Me.m_CompressionStream Is Nothing Then

        Me.m_CompressionStream.Close()
        Me.m_CompressionStream.Dispose()
        Me.m_CompressionStream = Nothing

      End If

      If Not Me.m_FileStream Is Nothing Then

        Me.m_FileStream.Close()
        Me.m_FileStream.Dispose()
        Me.m_FileStream = Nothing

      End If

    End Sub

  End Class
End Namespace
