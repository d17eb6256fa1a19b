' Writes tagged values as XML elements to a file or to an in-memory StringBuilder, always inside
' one wrapper element named by CONST_BASE_NODE, which opening starts and Close ends. WriteStart
' and WriteEnd open and close a container element. Each WriteValue emits one element whose text is
' the value, formatted so that the XML read stream's XmlConvert parsing accepts it. Close has to
' be the last call, since it ends the wrapper before the writer is released.
Imports ZENLELIX.Serializer.Serializers
Imports System.IO
Imports System.Xml

Namespace Serializers.XML
  Public Class cWriteStream_XML
    Inherits cWriteStream

    Private m_Writer As XmlWriter

#Region "constructors"
    Private Sub New()
      'force creation through NEW
    End Sub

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
    ''' For a memory target, output goes through m_StringWriter into m_StringBuilder, indented,
    ''' instead of to a file.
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
    ''' Open an xml file for writing. starts writing the xml file with a Delphi reference node.
    ''' </summary>
    ''' <returns>true if success</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      'Create the xml writer
      Me.m_Writer = New XmlTextWriter(Me.m_FileName, Nothing)

      ' Every later element sits inside this wrapper, which the reader steps into on Open and out
      ' of on Close.
      Me.WriteStart(Me.CONST_BASE_NODE)

      Return Not Me.m_Writer Is Nothing

    End Function

    Protected Overrides Function OpenForMemoryStream() As Boolean

      Me.m_StringBuilder = New System.Text.StringBuilder

      If Me.m_StringBuilder Is Nothing Then

        Return False

      End If

      Me.m_StringWriter = New StringWriter(Me.m_StringBuilder)

      If Me.m_StringWriter Is Nothing Then

        Return False

      End If

      'Create the xml writer
      Me.m_Writer = New XmlTextWriter(Me.m_StringWriter)

      If Me.m_Writer Is Nothing Then

        Return False

      Else

        'indent lines to show hierarchie
        CType(Me.m_Writer, XmlTextWriter).Formatting = Formatting.Indented

        ' Opens the same wrapper element as Open, which Close ends.
        Me.WriteStart(Me.CONST_BASE_NODE)

        Return True

      End If

    End Function

    ''' <summary>
    ''' Close the xml file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      ' Ends the wrapper element first, because once the writer is closed nothing more can be
      ' written.
      Me.WriteEnd(Me.CONST_BASE_NODE)

      If Not Me.m_Writer Is Nothing Then

        Me.m_Writer.Close()
        Me.m_Writer.Dispose()
        Me.m_Writer = Nothing

      End If

    End Sub

    Protected Overrides Sub WriteStart(ByVal inTag As String)

      Me.m_Writer.WriteStartElement(inTag)

    End Sub

    ''' <summary>
    ''' Closes the innermost open element; the tag is not checked against it.
    ''' </summary>
    Protected Overrides Sub WriteEnd(ByVal inTag As String)

      Me.m_Writer.WriteEndElement()

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Boolean)

      ' Boolean.ToString gives True or False, and lowering the case gives true or false, the forms
      ' XmlConvert.ToBoolean accepts when reading.
      Me.m_Writer.WriteElementString(inTag, inValue.ToString.ToLower)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Char)

      ' A Char becomes a one-character text, and the reader takes its first character back with
      ' CChar.
      Me.m_Writer.WriteElementString(inTag, CStr(inValue))

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As String)

      ' A null or empty string writes no text, so the element is written as an empty element,
      ' which the reader's String overload turns back into an empty string.
      Me.m_Writer.WriteElementString(inTag, inValue)

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int16)

      ' XmlConvert formats without culture settings, matching the XmlConvert.ToInt16 parse on
      ' reading.
      Me.m_Writer.WriteElementString(inTag, XmlConvert.ToString(inValue))

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Single = inValue

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      ' The invariant culture gives a period as the decimal separator, which XmlConvert.ToSingle
      ' needs on reading.
      Me.m_Writer.WriteElementString(inTag, tmp.ToString("G17", Globalization.CultureInfo.InvariantCulture))

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int32)

      Me.m_Writer.WriteElementString(inTag, XmlConvert.ToString(inValue))

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Dim tmp As Double = inValue

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      ' G17 writes 17 significant digits, enough to pick out the exact Double; for example 0.1 is
      ' written as 0.10000000000000001. The invariant culture gives the period that XmlConvert
      ' reads.
      Me.m_Writer.WriteElementString(inTag, tmp.ToString("G17", Globalization.CultureInfo.InvariantCulture))

    End Sub

    Protected Overrides Sub WriteValue(ByVal inTag As String, ByVal inValue As Int64)

      Me.m_Writer.WriteElementString(inTag, XmlConvert.ToString(inValue))

    End Sub

  End Class
End Namespace
