' Stand-in for the maker's ZENLELIX.FileOps library, which can't be had here: only what the serializer calls.
Namespace ZENLELIX.FileOps
  ''' <summary>
  ''' Gives an enum member another name that it may be read by.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Field)>
  Public Class cEnumObfuscationAttribute
    Inherits Attribute

    Private m_EnumName As String

    Public Sub New(ByVal inEnumName As String)
      Me.m_EnumName = inEnumName
    End Sub

    Public ReadOnly Property EnumName As String
      Get
        Return Me.m_EnumName
      End Get
    End Property

  End Class
End Namespace
