' Writes the plain binary layout compressed with gzip. Open places a GZipStream in compress mode
' between the BinaryWriter and the file, so the output of every inherited WriteValue overload is
' compressed on its way out. Close must run for the file to be complete, because the compressed
' data is only finished when the GZipStream is closed.
Imports System.IO
Imports System.IO.Compression
Imports ZENLELIX.Serializer.Serializers.Binary

Namespace Serializers.ZippedBinary
  ''' <summary>
  ''' Implements a cWriteStream to Serialize data to a compressed binary file
  ''' </summary>
  Public Class cWriteStream_ZippedBinary
    Inherits cWriteStream_Binary

    Private m_CompressionStream As GZipStream

#Region "constructors"
    Private Sub New()
      'force creation through NEW
    End Sub

    ''' <summary>
    ''' Chaining to the base's empty Protected New skips its file-opening constructor, so only this
    ''' class's Open creates the file.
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
    ''' Open a compressed binary file for writing
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      Me.m_FileStream = New FileStream(Me.m_FileName, FileMode.Create, FileAccess.Write)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      Me.m_CompressionStream = New GZipStream(Me.m_FileStream, CompressionMode.Compress)
      If Me.m_CompressionStream Is Nothing Then

        Return False

      End If

      Me.m_Writer = New BinaryWriter(Me.m_CompressionStream)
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

      ' Closed after the writer, which has flushed into it, and before the file, so the final
      ' compressed block and the gzip trailer reach the file before it closes.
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
