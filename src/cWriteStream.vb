' Serializes values into a tagged stream through a small set of abstract primitives. A derived
' writer supplies those primitives: WriteStart and WriteEnd bracket a nested value, and the
' WriteValue overloads emit one scalar. The public Write, WriteEnum and WriteObj overloads reduce
' nullables, lists, arrays, dictionaries and serializable types to those primitives with one
' layout: an exists flag when SerializeNullFlags is set, then a count, then each element under the
' same tag. Nullable scalars become a marker string followed by the value. Single and Double
' values carry an eDisplayUnitType down to WriteValue, and conversion depends on
' InitializeUnitController having built m_UnitController.
Option Strict On
Option Explicit On

Imports ZENLELIX.Units

Partial Public MustInherit Class cWriteStream
    Inherits cStream_Base

    ''' <summary>
    ''' Set from a writer's inConvertUnits. When True, the writers convert Single and Double values
    ''' with m_UnitController before they store them.
    ''' </summary>
    Protected m_ConvertToDisplayUnits As Boolean = False
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until InitializeUnitController runs. Unit conversion
    ''' in a derived writer can only work after that call.
    ''' </summary>
    Protected m_UnitController As cUnitsController
    ''' <summary>
    ''' Stays Nothing until a derived class assigns it. The StringBuilder property hands out this
    ''' same instance.
    ''' </summary>
    Protected m_StringBuilder As System.Text.StringBuilder
    ''' <summary>
    ''' Stays Nothing until a derived class assigns it. The StringWriter property hands out this
    ''' same instance.
    ''' </summary>
    Protected m_StringWriter As System.IO.StringWriter

    ''' <summary>
    ''' WriteObj and the structure Write(Of T) call WriteStart before the value's own Serialize
    ''' output and WriteEnd after it, both with the same tag. This lets a derived writer group
    ''' everything written in between under inTag.
    ''' </summary>
    Protected MustOverride Sub WriteStart(inTag As String)
    Protected MustOverride Sub WriteEnd(inTag As String)

    ''' <summary>
    ''' Every public Write overload ends in one of these scalar primitives. Only the Single and
    ''' Double forms also receive a unit type, which is where the derived writer can apply the
    ''' conversion.
    ''' </summary>
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Boolean)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Char)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As String)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Int16)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Single, inUnitType As eDisplayUnitType)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Int32)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Int64)
    Protected MustOverride Sub WriteValue(inTag As String, inValue As Double, inUnitType As eDisplayUnitType)

    ''' <summary>
    ''' Builds a new controller on each call, replacing any earlier one. inConvertFromUnits goes to
    ''' the constructor, and inConvertToUnits is added as a consistent set with the True argument.
    ''' While conversion is on, this must run before the first Single or Double is written.
    ''' </summary>
    Protected Sub InitializeUnitController(inConvertFromUnits As cUnitSet, inConvertToUnits As cUnitSet)
        m_UnitController = New cUnitsController(inConvertFromUnits)
        m_UnitController.AddConsistentUnitSet(inConvertToUnits, True)
    End Sub

    ''' <summary>
    ''' Delegates to the overridable OpenForMemoryStream and drops its Boolean result. The base
    ''' version of that method does nothing, so clearing has an effect only in a writer that
    ''' overrides it.
    ''' </summary>
    Public Sub ClearMemoryStream()
        OpenForMemoryStream()
    End Sub

    ''' <summary>
    ''' Overridable hook. This default returns False and changes no state.
    ''' </summary>
    Protected Overridable Function OpenForMemoryStream() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns the field's reference rather than a copy, so callers share the instance the writer
    ''' holds. It is Nothing until m_StringBuilder is assigned.
    ''' </summary>
    Public ReadOnly Property StringBuilder() As System.Text.StringBuilder
        Get
            Return m_StringBuilder
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared m_StringWriter reference, which is Nothing until a derived class assigns
    ''' it.
    ''' </summary>
    Public ReadOnly Property StringWriter() As System.IO.StringWriter
        Get
            Return m_StringWriter
        End Get
    End Property

    ''' <summary>
    ''' A value type can never be Nothing, so plain scalar overloads like this one go straight to
    ''' WriteValue with no exists flag.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Boolean)
        WriteValue(inTag, inValue)
    End Sub

    ''' <summary>
    ''' A nullable scalar is written as the something marker plus the value, or as the nothing
    ''' marker alone. Both markers go through Write(String), so with SerializeNullFlags set each is
    ''' preceded by an exists flag of True. Example with flags on, tag "A" and value True: A &amp;
    ''' CONST_EXISTS_TAG = True, then A = CONST_SOMETHING_STRING, then A = True. For Nothing it
    ''' writes the flag and CONST_NOTHING_STRING only.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Boolean?)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    ''' <summary>
    ''' This collection layout is shared by every list, array and dictionary overload below. The
    ''' exists flag comes first, only under SerializeNullFlags, then the count, then each element
    ''' under the unchanged inTag. A Nothing list with flags off writes nothing at all, while an
    ''' empty list writes a count of 0. Example with flags on, tag "B" and list {True, False}: B
    ''' &amp; CONST_EXISTS_TAG = True, B &amp; CONST_COUNT_TAG = 2, B = True, B = False.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As List(Of Boolean))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Boolean())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each element goes through the nullable overload, so it adds its own marker string, and its
    ''' value when present, after the count. The count is the number of elements, not the number of
    ''' writes that follow.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As List(Of Boolean?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Boolean?())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The Char overloads mirror the Boolean ones exactly. Scalars go to WriteValue, nullables
    ''' become marker plus value, and collections become flag, count and elements.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Char)
        WriteValue(inTag, inValue)
    End Sub

    Public Sub Write(inTag As String, inValue As Char?)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Char))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Char())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Char?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Char?())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Strings are the only scalar here that can be Nothing, so they take their own exists flag
    ''' under SerializeNullFlags. A Nothing string with flags off produces no output at all.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As String)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            WriteValue(inTag, inValue)
        End If
    End Sub

    ''' <summary>
    ''' Each element passes through Write(String). With flags on, every element carries its own
    ''' exists flag. With flags off, a Nothing element writes nothing, yet it is still included in
    ''' the count already written.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As String())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of String))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each dictionary entry is two consecutive writes under inTag, key first and then value.
    ''' Keys(i) and Values(i) are taken at the same position, so the pairs stay matched. Example
    ''' with flags on, tag "D" and {3: "x"}: D &amp; CONST_EXISTS_TAG = True, D &amp;
    ''' CONST_COUNT_TAG = 1, D = 3, then the string's own D &amp; CONST_EXISTS_TAG = True, then D =
    ''' "x".
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, String))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' This uses the same key-then-value layout, but both key and value go through Write(String).
    ''' With flags on, each of them carries its own exists flag.
    ''' </summary>
    Public Sub Write(inTag As String, ByRef inValue As Dictionary(Of String, String))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' From here the Int16, Int32 and Int64 groups repeat the Boolean pattern. Scalars go straight
    ''' to WriteValue, nullables become marker plus value, and lists and arrays become flag, count
    ''' and elements.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Int16)
        WriteValue(inTag, inValue)
    End Sub

    Public Sub Write(inTag As String, inValue As Int16?)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int16))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int16())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int16?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int16?())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' A Single keeps its eDisplayUnitType all the way to WriteValue. Every Single and Double
    ''' collection below passes one unit type, and it applies to all of its elements.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Single, inUnitType As eDisplayUnitType)
        WriteValue(inTag, inValue, inUnitType)
    End Sub

    ''' <summary>
    ''' The marker string carries no unit. Only the value write passes inUnitType.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Single?, inUnitType As eDisplayUnitType)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value, inUnitType)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Single), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Single(), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Single?), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Single?(), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i), inUnitType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts, dictionary keys, enum values and the -1 for a Nothing object are all written through
    ''' this Int32 overload.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Int32)
        WriteValue(inTag, inValue)
    End Sub

    Public Sub Write(inTag As String, inValue As Int32?)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int32))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int32())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int32?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int32?())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each value is a whole List(Of Integer). After its key, the list expands into the nested
    ''' layout: its own exists flag under flags, its own count, then its elements, all under the
    ''' outer tag.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, List(Of Integer)))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, Integer))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values take the nullable Int32 path, so each entry becomes the key, a marker string and,
    ''' when present, the value.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, Integer?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int64)
        WriteValue(inTag, inValue)
    End Sub

    ''' <summary>
    ''' As with Single?, only the value write carries inUnitType. The marker is a plain string.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Double?, inUnitType As eDisplayUnitType)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value, inUnitType)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Double), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Double(), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Double?), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Double?(), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i), inUnitType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A SortedList enumerates in ascending key order, so the pairs come out sorted by key. Keys
    ''' and values get separate unit types, so a derived writer can convert each side with its own
    ''' unit.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As SortedList(Of Double, Double), inKeyUnitType As eDisplayUnitType, inValueUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i), inKeyUnitType)
                Write(inTag, inValue.Values(i), inValueUnitType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The Integer key is written plainly with no unit. Only the Double value receives inUnitType.
    ''' </summary>
    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, Double), inUnitType As eDisplayUnitType)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i), inUnitType)
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Double, inUnitType As eDisplayUnitType)
        WriteValue(inTag, inValue, inUnitType)
    End Sub

    Public Sub Write(inTag As String, inValue As Int64?)
        If inValue.HasValue Then
            Write(inTag, CONST_SOMETHING_STRING)
            Write(inTag, inValue.Value)
        Else
            Write(inTag, CONST_NOTHING_STRING)
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int64))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int64())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As List(Of Int64?))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Int64?())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue(i))
            Next
        End If
    End Sub

    Public Sub Write(inTag As String, inValue As Dictionary(Of Integer, Int64))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The value is boxed to Object so that CInt can convert any enum type T, and it is then
    ''' written as a plain Int32. The stream therefore holds the number, not the name. CInt throws
    ''' if T cannot be converted to Integer or its value falls outside the Int32 range.
    ''' </summary>
    Public Sub WriteEnum(Of T)(inTag As String, inValue As T)
        Dim valueObject As Object = inValue
        Write(inTag, CInt(valueObject))
    End Sub

    ''' <summary>
    ''' The list form uses the collection layout and sends each element through the scalar
    ''' WriteEnum.
    ''' </summary>
    Public Sub WriteEnum(Of T)(inTag As String, inValue As List(Of T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                WriteEnum(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The key is written as an Int32, and the value as its enum number through WriteEnum.
    ''' </summary>
    Public Sub WriteEnum(Of T)(inTag As String, inValue As Dictionary(Of Integer, T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                WriteEnum(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' A structure can never be Nothing, so no exists flag or type tag is written. The block is
    ''' WriteStart, then the structure's Serialize calling back into this writer, then WriteEnd with
    ''' the same tag. inValue is a copy, so any change Serialize makes to it is not seen by the
    ''' caller.
    ''' </summary>
    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As T)
        WriteStart(inTag)
        inValue.Serialize(Me)
        WriteEnd(inTag)
    End Sub

    ''' <summary>
    ''' Each element gets its own WriteStart and WriteEnd block under inTag, after the count.
    ''' </summary>
    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As List(Of T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(Of T)(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As T())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(Of T)(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The key is written outside the value's block, just before that block's WriteStart.
    ''' </summary>
    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values(i) is a List(Of T), so this call resolves to the list overload. Each entry becomes a
    ''' key followed by a nested list with its own flag and count.
    ''' </summary>
    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, List(Of T)))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values(i) is a Dictionary(Of Integer, T), so this call resolves to the dictionary overload
    ''' above. The result is two levels of key and count under one tag.
    ''' </summary>
    Public Sub Write(Of T As {Structure, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, Dictionary(Of Integer, T)))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                Write(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike the collection overloads, the exists flag here is written after WriteStart, inside
    ''' the block. A Nothing object therefore still produces a start and end pair.
    ''' </summary>
    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As T)
        WriteStart(inTag)
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        ' The class-type tag goes out ahead of the body, so a reader has it before any member
        ' values. It is written under the same tag as the exists flag and the body. Without
        ' flags, a Nothing object is told by a class-type tag of -1.
        If inValue IsNot Nothing Then
            Write(inTag, inValue.ClassTypeTag)
            inValue.Serialize(Me)
        ElseIf Not SerializeNullFlags Then
            Write(inTag, -1)
        End If
        ' WriteEnd runs on every path, so the WriteStart above is always matched. With flags on, a
        ' Nothing object's block holds only the False exists flag.
        WriteEnd(inTag)
    End Sub

    ''' <summary>
    ''' Each element becomes a full WriteObj block. A Nothing element still writes start and end,
    ''' and a reader tells it apart by its exists flag or by the -1 type tag.
    ''' </summary>
    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As List(Of T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                WriteObj(Of T)(inTag, inValue.Item(i))
            Next
        End If
    End Sub

    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As T())
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                WriteObj(Of T)(inTag, inValue(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each key is written outside its value's block, just before that block's WriteStart.
    ''' </summary>
    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, T))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                WriteObj(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values(i) is a List(Of T), so this call goes to the list overload of WriteObj. Each entry
    ''' becomes a key followed by a nested list of object blocks.
    ''' </summary>
    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, List(Of T)))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                WriteObj(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values(i) is a Dictionary(Of Integer, T), so this call resolves to the dictionary overload
    ''' above. That nests a second key-and-block level under the same tag.
    ''' </summary>
    Public Sub WriteObj(Of T As {Class, iSerializableObj})(inTag As String, inValue As Dictionary(Of Integer, Dictionary(Of Integer, T)))
        If SerializeNullFlags Then
            Write(inTag & CONST_EXISTS_TAG, inValue IsNot Nothing)
        End If
        If inValue IsNot Nothing Then
            Write(inTag & CONST_COUNT_TAG, inValue.Count)
            For i = 0 To inValue.Count - 1
                Write(inTag, inValue.Keys(i))
                WriteObj(Of T)(inTag, inValue.Values(i))
            Next
        End If
    End Sub

End Class
