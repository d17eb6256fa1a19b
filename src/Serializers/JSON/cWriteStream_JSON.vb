' Writes tagged values as indented JSON, either to a file or into an in-memory StringBuilder,
' through one JsonTextWriter. Opening writes the root object's opening brace. Each
' WriteStart/WriteEnd pair wraps later values in a nested object named by the tag, and each
' WriteValue adds one property. Close must be called last: it writes the root's closing brace and
' then releases the writers and the file. For example, WriteStart("A"), WriteValue("X", 1),
' WriteEnd("A") and Close give {"A": {"X": 1}}, spread over indented lines.
Imports System.IO
Imports Newtonsoft.Json

Namespace Serializers.JSON
  Public Class cWriteStream_JSON
    Inherits cWriteStream

    Private m_Writer As JsonTextWriter
    Private m_StreamWriter As StreamWriter
    Private m_FileStream As FileStream

#Region "constructors"
    Private Sub New()
      'force creation through NEW
    End Sub

    ''' <summary>
    ''' For a file target, the unit controller and flag are set before Open, so values written later
    ''' can already be converted.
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

    ''' <summary>
    ''' For a memory target, no file name is set, and the text builds up in m_StringBuilder, where
    ''' it stays after Close.
    ''' </summary>
    Friend Sub New(ByVal inConvertFromUnits As ZENLELIX.Units.cUnitSet, _
                   ByVal inConvertToUnits As ZENLELIX.Units.cUnitSet, _
                   Optional ByVal inConvertUnits As Boolean = False)

      Me.InitializeUnitController(inConvertFromUnits, inConvertToUnits)

      Me.m_ConvertToDisplayUnits = inConvertUnits

      'memory stream serialization
      Me.OpenForMemoryStream()

    End Sub

#End Region

    ''' <summary>
    ''' Open a JSON file for writing
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      ' FileMode.Create makes a new file or empties an existing one, so earlier contents are lost.
      Me.m_FileStream = File.Open(Me.m_FileName, FileMode.Create, FileAccess.Write)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      Me.m_StreamWriter = New StreamWriter(Me.m_FileStream)
      If Me.m_StreamWriter Is Nothing Then

        Return False

      End If

      Me.m_Writer = New JsonTextWriter(Me.m_StreamWriter)
      If Me.m_Writer Is Nothing Then

        Return False

      Else

        'start the json format
        Me.m_Writer.Formatting = Formatting.Indented
        Me.m_Writer.WriteStartObject()

        Return Not Me.m_Writer Is Nothing

      End If

    End Function

    ''' <summary>
    ''' Performs the same root-object setup as Open, but the StreamWriter and FileStream stay unset,
    ''' so Close skips them and only ends the JsonTextWriter and the StringWriter.
    ''' </summary>
    Protected Overrides Function OpenForMemoryStream() As Boolean

      Me.m_StringBuilder = New System.Text.StringBuilder

      If Me.m_StringBuilder Is Nothing Then

        Return False

      End If

      Me.m_StringWriter = New StringWriter(Me.m_StringBuilder)

      If Me.m_StringWriter Is Nothing Then

        Return False

      End If

      Me.m_Writer = New JsonTextWriter(Me.m_StringWriter)
      If Me.m_Writer Is Nothing Then

        Return False

      Else

        'start the json format
        Me.m_Writer.Formatting = Formatting.Indented
        Me.m_Writer.WriteStartObject()

        Return True

      End If

    End Function

    ''' <summary>
    ''' Close the JSON file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      'end the json format
      Me.m_Writer.WriteEndObject()

      ' The root's closing brace has just been written, before the writer is closed, so the JSON
      ' is complete; each following block runs only for the target in use and clears its field.
      If Not Me.m_Writer Is Nothing Then

        Me.m_Writer.Close()
        Me.m_Writer = Nothing

      End If

      If Not Me.m_StreamWriter Is Nothing Then

        Me.m_StreamWriter.Close()
        Me.m_StreamWriter.Dispose()
        Me.m_StreamWriter = Nothing

      End If

      If Not Me.m_StringWriter Is Nothing Then

        Me.m_StringWriter.Close()
        Me.m_StringWriter.Dispose()
        Me.m_StringWriter = Nothing

      End If

      If Not Me.m_FileStream Is Nothing Then

        Me.m_FileStream.Close()
        Me.m_FileStream.Dispose()
        Me.m_FileStream = Nothing

      End If

    End Sub

    ''' <summary>
    ''' Writes the tag as a property name whose value is a new object. This pairs with WriteEnd,
    ''' which closes the innermost open object whatever its tag.
    ''' </summary>
    Protected Overrides Sub WriteStart(ByVal inTag As String)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteStartObject()

    End Sub

    Protected Overrides Sub WriteEnd(ByVal inTag As String)

      Me.m_Writer.WriteEndObject()

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Boolean)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Char)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As String)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int16)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

    ''' <summary>
    ''' When conversion is on, the number passes through the unit controller for inUnitType before
    ''' it is written, so the file holds the converted value and the reader gets it back
    ''' unconverted.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Single = inValue

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(tmp)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int32)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Double = inValue

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(tmp)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int64)

      Me.m_Writer.WritePropertyName(inTag)
      Me.m_Writer.WriteValue(inValue)

    End Sub

  End Class
End Namespace
