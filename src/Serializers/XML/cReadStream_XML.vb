Imports ZENLELIX.Serializer.Serializers
Imports System.Xml

Namespace Serializers.XML
  ''' <summary>
  '''  implements a cReadStream to Deserialize data from an xml file
  ''' </summary>
  Public Class cReadStream_XML
    Inherits cReadStream

    Private m_Reader As XmlReader

#Region "constructors"
    Private Sub New()
      'force creation through NEW
    End Sub

    Friend Sub New(ByVal inFileName As String)

      Me.m_ConvertToDisplayUnits = False
      Me.InitializeUnitController(New ZENLELIX.Units.cUnitSet, New ZENLELIX.Units.cUnitSet)

      Me.m_FileName = inFileName

      Me.Open()

    End Sub

#End Region

    ''' <summary>
    ''' Open an xml file for reading. Xml file is already assumed to contain a Delphi reference node.
    ''' reads that node to be sure that it's stripped from the serialization element name.
    ''' </summary>
    ''' <returns>true if successful</returns>
    ''' <remarks></remarks>
    Public Overrides Function Open() As Boolean

      ' XmlTextReader starts before the first node. ReadStartElement first moves to content,
      ' skipping any declaration and whitespace, then takes the base element's start tag.
      Me.m_Reader = New XmlTextReader(Me.m_FileName)

      Me.ReadStart(Me.CONST_BASE_NODE)

      Return Not Me.m_Reader Is Nothing

    End Function

    ''' <summary>
    ''' Close the xml file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Close()

      ' Takes the base element's end tag, so every element inside it must already have been read,
      ' or ReadEndElement throws an XmlException; the file is closed either way.
      Try
        Me.ReadEnd(Me.CONST_BASE_NODE)
      Finally

        If Not Me.m_Reader Is Nothing Then

          Me.m_Reader.Close()
          Me.m_Reader.Dispose()
          Me.m_Reader = Nothing

        End If

      End Try

    End Sub

    Protected Overrides Sub ReadStart(ByVal inTag As String)

      ' inTag is ignored and the element name is not checked, so reads must follow the order of
      ' the writes.
      Me.m_Reader.ReadStartElement()

    End Sub

    Protected Overrides Sub ReadEnd(ByVal inTag As String)

      Me.m_Reader.ReadEndElement()

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Boolean)

      Me.ReadStart(inTag)
      ' XmlConvert.ToBoolean accepts only "true", "false", "1" or "0", which matches the writer's
      ' lower-case output.
      outValue = XmlConvert.ToBoolean(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Char)

      Me.ReadStart(inTag)
      outValue = CChar(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As String)

      ' An empty element such as <Empty /> has no end tag. Any other holds text or whitespace,
      ' all of which is the value, up to its end tag.
      Me.m_Reader.MoveToContent()
      Dim isEmpty As Boolean = Me.m_Reader.IsEmptyElement
      Me.ReadStart(inTag)

      If Not isEmpty Then

        outValue = Me.m_Reader.ReadContentAsString
        Me.ReadEnd(inTag)

      Else

        outValue = ""

      End If

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int16)

      Me.ReadStart(inTag)
      outValue = XmlConvert.ToInt16(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Single, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Me.ReadStart(inTag)
      ' XmlConvert parses with invariant rules, so a period is always the decimal separator
      ' whatever the machine's culture.
      Dim tmp As Single = XmlConvert.ToSingle(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int32)

      Me.ReadStart(inTag)
      outValue = XmlConvert.ToInt32(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Double, ByVal inUnitType As ZENLELIX.Units.eDisplayUnitType)

      Me.ReadStart(inTag)
      Dim tmp As Double = XmlConvert.ToDouble(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

      If Me.m_ConvertToDisplayUnits Then

        tmp = Me.m_UnitController.ConvertToUnits(tmp, inUnitType)

      End If

      outValue = tmp

    End Sub

    Protected Overrides Sub ReadValue(ByVal inTag As String, ByRef outValue As Int64)

      Me.ReadStart(inTag)
      outValue = XmlConvert.ToInt64(Me.m_Reader.ReadContentAsString)
      Me.ReadEnd(inTag)

    End Sub

  End Class
End Namespace
