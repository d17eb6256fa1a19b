' Abstract base for stream classes that holds the container file name and shared tag constants,
' converts between strings and UTF-8 byte arrays, and leaves Open and Close to each derived class.
Option Explicit On
Option Strict On
Option Infer On

Imports ZENLELIX.FileOps
Imports ZENLELIX.Units
Imports Newtonsoft.Json

Public MustInherit Class cStream_Base

    ''' <summary>Short name of file container to be parsed and serialized, includes the file extension (ie .MODEL)</summary>
    Protected m_FileName As String

#Region " Object Data tag constants "

    Protected Const CONST_NOTHING_STRING As String = "~"
    Protected Const CONST_SOMETHING_STRING As String = "~~"
    Protected Const CONST_EXISTS_TAG As String = "_Exists"
    Protected Const CONST_COUNT_TAG As String = "_Count"
    Protected Const CONST_BASE_NODE As String = "PlantModel"

#End Region

    Protected Function StrToByteArray(ByVal str As String) As Byte()
        ' The Static encoder is built on the first call and reused on later calls by the same
        ' instance; passing Nothing makes GetBytes throw.
        Static oEncoding As New System.Text.UTF8Encoding()
        Return oEncoding.GetBytes(str)
    End Function

    Protected Function ByteArraytoStr(ByVal dBytes() As Byte) As String
        Static oEncoding As New System.Text.UTF8Encoding()
        Return oEncoding.GetString(dBytes)
    End Function

    Public SerializeNullFlags As Boolean = True

    ''' <summary>
    ''' Each subclass decides what True and False mean for its own open.
    ''' </summary>
    Public MustOverride Function Open() As Boolean
    Public MustOverride Sub Close()

End Class
