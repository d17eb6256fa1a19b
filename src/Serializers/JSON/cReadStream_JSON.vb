' Reads back, token by token, the JSON that the JSON write stream produces: one root object whose
' members are either a property holding a single value or a property holding a nested object. Open
' leaves the JsonTextReader on the root's opening brace. After that, each ReadStart, ReadEnd and
' ReadValue call advances a fixed number of tokens. The tag names are never compared, so values
' must be read in exactly the order and nesting in which they were written. One call out of step
' shifts every later read onto the wrong token.
Imports System.IO
Imports Newtonsoft.Json

Namespace Serializers.JSON
  Public Class cReadStream_JSON
    Inherits cReadStream

    Private m_Reader As JsonTextReader
    Private m_StreamReader As StreamReader
    Private m_FileStream As FileStream

#Region "constructors"
    Protected Sub New()
      'force creation through NEW
    End Sub

    ''' <summary>
    ''' Reading never converts units: the flag is cleared, the controller gets two fresh unit sets,
    ''' and then the file is opened at once.
    ''' </summary>
    Friend Sub New(ByVal inFileName As String)

      Me.m_ConvertToDisplayUnits = False
      Me.InitializeUnitController(New ZENLELIX.Units.cUnitSet, New ZENLELIX.Units.cUnitSet)
      Me.m_FileName = inFileName
      Me.Open()

    End Sub

#End Region

    ''' <summary>
    ''' Open a JSON file for reading
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      Me.m_FileStream = File.Open(Me.m_FileName, FileMode.Open, FileAccess.Read)

      If Me.m_FileStream Is Nothing Then

        Return False

      End If

      Me.m_StreamReader = New StreamReader(Me.m_FileStream)
      If Me.m_StreamReader Is Nothing Then

        Return False

      End If

      Me.m_Reader = New JsonTextReader(Me.m_StreamReader)
      If Me.m_Reader Is Nothing Then

        Return False

      End If

      ' A string that looks like a date stays the string that was written.
      Me.m_Reader.DateParseHandling = DateParseHandling.None

      'start the json format
      Me.m_Reader.Read()

      Return True

    End Function

    ''' <summary>
    ''' Close the JSON file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      If Not Me.m_Reader Is Nothing Then

        Me.m_Reader.Close()
        Me.m_Reader = Nothing

      End If

      If Not Me.m_FileStream Is Nothing Then

        Me.m_FileStream.Close()
        Me.m_FileStream.Dispose()
        Me.m_FileStream = Nothing

      End If

    End Sub

    ''' <summary>
    ''' Consumes two tokens: the property name holding the tag, then the StartObject of the nested
    ''' object, so the next read lands on that object's first member.
    ''' </summary>
    Protected Overrides Sub ReadStart(ByVal inTag As String)

      Me.m_Reader.Read()
      Me.m_Reader.Read()

    End Sub

    ''' <summary>
    ''' Consumes one token, the EndObject that closes the object entered by the matching ReadStart.
    ''' </summary>
    Protected Overrides Sub ReadEnd(ByVal inTag As String)

      Me.m_Reader.Read()

    End Sub

    ''' <summary>
    ''' Each ReadValue skips the property-name token and stops on the value token. Its Value is an
    ''' Object that the VB cast converts; for example, {"Count": 5} leaves Value holding 5, and CInt
    ''' turns it into the Int32 5.
    ''' </summary>
    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Boolean)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CBool(Me.m_Reader.Value)

    End Sub

    ''' <summary>
    ''' The writer stores a Char as a one-character string, and CChar takes its first character
    ''' back.
    ''' </summary>
    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Char)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CChar(Me.m_Reader.Value)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As String)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CStr(Me.m_Reader.Value)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int16)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CShort(Me.m_Reader.Value)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      Dim tmp As Single = CSng(Me.m_Reader.Value)

      ' Conversion is applied after parsing, so the file holds the value as stored; with the
      ' constructor clearing the flag, this branch runs only if m_ConvertToDisplayUnits is set
      ' afterwards.
      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int32)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CInt(Me.m_Reader.Value)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      Dim tmp As Double = CDbl(Me.m_Reader.Value)

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int64)

      Me.m_Reader.Read()
      Me.m_Reader.Read()
      outValue = CLng(Me.m_Reader.Value)

    End Sub

  End Class
End Namespace
