Imports ZENLELIX.Units

''' <summary>
''' Defines the functionality for reading serialized data
''' </summary>
''' <remarks> </remarks>
Public MustInherit Class cReadStream : Inherits cStream_Base

#Region " Data Members "

    ''' <summary>
    ''' Flag that tells whether or not to convert units.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_ConvertToDisplayUnits As Boolean = False

    ''' <summary>
    ''' Holds the controller for conversion to display units
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_UnitController As cUnitsController


#End Region

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Other conromodels have special serialization for compress, dynamicly sized or indexed </remarks>
    Protected MustOverride Sub ReadStart(ByVal inTag As String)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Other conromodels have special serialization for compress, dynamicly sized or indexed </remarks>
    Protected MustOverride Sub ReadEnd(ByVal inTag As String)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Boolean)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Char)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As String)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Int16)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Single, ByVal inUnitType As eDisplayUnitType)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Int32)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Double, ByVal inUnitType As eDisplayUnitType)

    '''<summary> NEW FOR ZENLELIX </summary>
    '''<remarks>Type for type to make for saving stand alone, general Utility type objects.</remarks>
    Protected MustOverride Sub ReadValue(ByVal inTag As String, ByRef outValue As Int64)


#Region " Unit conversion Methods "

    ''' <summary>
    ''' Creates the unit controller for converting the internally stored units
    ''' to the unit required by the user.
    ''' </summary>
    ''' <param name="inConvertFromUnits">The unit set to convert from</param>
    ''' <param name="inConvertToUnits">The unit set to convert to</param>
    ''' <remarks></remarks>
    Protected Sub InitializeUnitController(ByVal inConvertFromUnits As cUnitSet, ByVal inConvertToUnits As cUnitSet)
        'create the unit controller
        m_UnitController = New cUnitsController(inConvertFromUnits)
        'Add the consistent unit set
        m_UnitController.AddConsistentUnitSet(inConvertToUnits, True)
    End Sub

    ''' <summary>
    ''' Property to set or get the flag indicating whether to convert
    ''' unit sytem during serialization and deserialization.
    ''' </summary>
    ''' <value>True to convert units</value>
    ''' <remarks></remarks>
    Public Property ConvertUnits() As Boolean
        Get
            Return m_ConvertToDisplayUnits
        End Get
        Set(ByVal value As Boolean)
            ' Setting this does not create or replace m_UnitController; UpdateUnitSettings
            ' does that. Nothing in this class reads the flag or the controller; the unit type
            ' is only passed through to the ReadValue overrides.
            m_ConvertToDisplayUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Allows the external reference to update the primary unit settings used during 
    ''' serialization and deserialization. Especially useful when the unit system has 
    ''' changed during the execution. Such a change isn't automatically detected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateUnitSettings(ByVal inConvertFromUnits As cUnitSet, ByVal inConvertToUnits As cUnitSet)
        'Configure the unit controller.
        InitializeUnitController(inConvertFromUnits, inConvertToUnits)
    End Sub


#End Region

    ''' <summary>
    ''' Returns true if the value exists
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValueExists(ByVal inTag As String) As Boolean
        ' With SerializeNullFlags off, no flag is read and every value counts as present, so a
        ' count and elements are always expected. With it on, a Boolean is read from inTag &
        ' CONST_EXISTS_TAG before the value.
        Dim exists As Boolean = True    'Default to true in the case of legacy conversion model
        ' The flag goes through Read(Boolean), which reads no flag of its own, so this does
        ' not recurse.
        If SerializeNullFlags Then Read(inTag & CONST_EXISTS_TAG, exists)
        Return exists
    End Function

    ''' <summary>
    ''' 'The bool reading methods
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Boolean)
        'Now read the object
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' A nullable variable... may be a compiler internal thing, can be null
    ''' Some variables are invalid positive bool, true, false, null. This allows nullable bool. 
    ''' These are more common when trying to save or use the data.ex in vb.net dont think(col2(x) = col1(x) or y. 
    ''' y is always true &amp; col1 is truenull but you want col2(x) to be set to soemthing fixed, string name for example.
    ''' A flag tag must be saved with the nullable for C# legacy conversion compatibility.
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Boolean?)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        ' The nullable layout is a marker string under inTag, followed by the value under the
        ' same tag only when the marker equals CONST_SOMETHING_STRING. With SerializeNullFlags
        ' on, Read(String) first reads inTag & CONST_EXISTS_TAG, so a present Boolean? takes
        ' three reads: flag, marker, value.
        Read(inTag, somethingString)
        Dim tmp As Boolean
        ' Any other marker, including Nothing from an absent string, gives Nothing and reads
        ' no value.
        If somethingString = CONST_SOMETHING_STRING Then
            Read(inTag, tmp)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A list of Booleans
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Boolean))
        ' Every collection reader below uses this layout. First comes the existence flag when
        ' SerializeNullFlags is on, then an Int32 count under inTag & CONST_COUNT_TAG, then
        ' each element under inTag in order. Three Booleans under "A" are read as A &
        ' CONST_EXISTS_TAG, A & CONST_COUNT_TAG = 3, then A three times.
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        ' The count is read with no flag of its own. A count of 0 or below runs no iterations
        ' and gives an empty list, not Nothing.
        Read(inTag & CONST_COUNT_TAG, Count1)
        ' outValue is assigned before the loop, so an exception in an element read leaves the
        ' caller with a partial list.
        outValue = New List(Of Boolean)
        Dim temp As Boolean
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' An array of booleans
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Boolean)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        ' Items are gathered in a List and copied out with ToArray, so a count of 0 gives a
        ' zero-length array.
        Dim items As New List(Of Boolean)
        Dim temp As Boolean
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' A list of various nulls as a discussed above.
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Boolean?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Boolean?)
        Dim temp As Boolean?
        For i = 0 To Count1 - 1
            ' Each element is a full nullable read with its own marker (and flag), so Nothing
            ' elements survive inside a present list.
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' An array of the various versions of null bools
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Boolean?)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Boolean?)
        Dim temp As Boolean?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ' The char reading methods

    ''' <summary>
    ''' single char
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Char)
        'Now read the object
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' same pattern as for bool, with necessary changes
    ''' 
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Char?)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        ' Same marker-then-value layout as Boolean?.
        Read(inTag, somethingString)
        Dim tmp As Char
        If somethingString = CONST_SOMETHING_STRING Then
            Read(inTag, tmp)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' List of char
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Char))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Char)
        Dim temp As Char
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' same pattern
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Char)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Char)
        Dim temp As Char
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' same pattern
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Char?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Char?)
        Dim temp As Char?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Same pattern
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Char?)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Char?)
        Dim temp As Char?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub


    ' string reading methods

    ''' <summary>
    ''' strings are reference types. With ZENLELIX support classes we use extensively. Nulls, fror strings, do no take up disk space, 
    ''' in effect version 8.40 the C+ legacy conversion models were patched to work with existence flags and null strings not taking
    ''' any disk space.
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As String)
        ' Strings are the one scalar type with an existence flag, so an absent string reads
        ' back as Nothing, not "".
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' list of strings
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of String))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of String)
        For i = 0 To Count1 - 1
            Dim temp As String = ""
            ' An absent element comes back as Nothing and is added as such.
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' array of strings
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As String)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of String)
        For i = 0 To Count1 - 1
            Dim temp As String = ""
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub


    ''' <summary>
    ''' Dictionary of Int32, string
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Integer, String))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, String)
        Dim temp1 As Integer
        For i = 0 To Count1 - 1
            ' The Int32 key (no flag) and the String value (with its own flag when enabled)
            ' alternate under inTag. A repeated key makes Add throw ArgumentException.
            Me.Read(inTag, temp1)
            Dim temp2 As String = ""
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub
    ''' <summary>
    ''' Dictionary of string, string
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of String, String))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of String, String)
        For i = 0 To Count1 - 1
            Dim temp1 As String = ""
            ' An absent key reads as Nothing, and Dictionary.Add throws ArgumentNullException
            ' for a Nothing key.
            Me.Read(inTag, temp1)
            Dim temp2 As String = ""
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ' Int16 reading methods
    ''' <summary>
    ''' single object short, Int16
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int16)
        'Now read the object
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' same pattern as for bool, with necessary changes
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int16?)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        ' Same marker-then-value layout as Boolean?.
        Read(inTag, somethingString)
        Dim tmp As Int16
        If somethingString = CONST_SOMETHING_STRING Then
            Read(inTag, tmp)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' List (dynamic array ) of a simple short type, Int16 
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int16))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int16)
        Dim temp As Int16
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Simple short array, Int16
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int16)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int16)
        Dim temp As Int16
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' List of simple short with nullable(ability to be Nothing), Int16
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int16?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int16?)
        Dim temp As Int16?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Array of short, nullable shorts, Int16
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int16?)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int16?)
        Dim temp As Int16?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

#Region " Single, float "

    ''' <summary>
    ''' Single reading methods
    ''' Single, reading units converted from Unitless to user defined display units
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <param name="inUnitType"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Single,
                              ByVal inUnitType As eDisplayUnitType)
        'Now read the object
        ReadValue(inTag, outValue, inUnitType)
    End Sub

    ''' <summary>
    ''' Single reading methods
    ''' single nullable value, is allowed to be nothing
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Single?, ByVal inUnitType As eDisplayUnitType)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        Read(inTag, somethingString)
        Dim tmp As Single
        If somethingString = CONST_SOMETHING_STRING Then
            ' The unit type is applied only to a present value; a Nothing result skips the
            ' value read and its conversion.
            Read(inTag, tmp, inUnitType)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Single reading methods
    ''' List of singles
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Single), ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Single)
        Dim temp As Single
        For i = 0 To Count1 - 1
            ' Every element is read with the same inUnitType.
            Me.Read(inTag, temp, inUnitType)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Single reading like the other simple types
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Single, ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Single)
        Dim temp As Single
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' Nullable single
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Single?), ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Single?)
        Dim temp As Single?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Nullable single
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Single?, ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Single?)
        Dim temp As Single?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub


#End Region

    ' Int32 reading methods
    ''' <summary>
    ''' single int32, it is always talking abuot bits
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int32)
        'Now read the object
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' nullable int32
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int32?)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        ' Same marker-then-value layout as Boolean?.
        Read(inTag, somethingString)
        Dim tmp As Int32
        If somethingString = CONST_SOMETHING_STRING Then
            Read(inTag, tmp)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' list of (32bit) ints
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int32))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int32)
        Dim temp As Int32
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' array of int32s, an integer always seens to be 32bits
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int32)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int32)
        Dim temp As Int32
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' list of nullable int32
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int32?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int32?)
        Dim temp As Int32?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Array of nullable Int32s
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int32?)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int32?)
        Dim temp As Int32?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' 713 NOT in C+ but in some versions of C#, 
    ''' Dictionary(Of Int32, List(Of int))  Was used in Im200 for AuxLib2AuxList  
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Int32, List(Of Int32)))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Int32, List(Of Int32))
        Dim temp1 As Int32
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            Dim temp2 As New List(Of Int32)
            ' The fresh list is replaced by the nested read, so a value can be Nothing when
            ' its own flag was false. The nested count uses the same inTag & CONST_COUNT_TAG
            ' tag.
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' old Dictionary(of int32, int32) old should be used for common conversion (ASCII) ect.
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Int32, Int32))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Int32, Int32)
        Dim temp1 As Int32
        Dim temp2 As Int32
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            ' Key and value are bare Int32 reads with no flags; a repeated key throws
            ' ArgumentException.
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' Simple ZENLELIX conversion, not using for legacy support. Not maintained in C+. For saving code bloat in between C+ and C#, 
    ''' constant should be equally as fast and the same size to save. 
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Int32, Int32?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Int32, Int32?)
        Dim temp1 As Int32
        Dim temp2 As Int32?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            ' Each value is a nullable read with its own marker, so a key can map to Nothing.
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

#Region " double "

    ''' <summary>
    ''' single Double floating point , reading units into display units
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Double, ByVal inUnitType As eDisplayUnitType)
        'Now read the object
        ReadValue(inTag, outValue, inUnitType)
    End Sub

    ''' <summary>
    ''' Single nullable double
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Double?, ByVal inUnitType As eDisplayUnitType)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        Read(inTag, somethingString)
        Dim tmp As Double
        If somethingString = CONST_SOMETHING_STRING Then
            ' As for Single?, conversion applies only when the marker says a value follows.
            Read(inTag, tmp, inUnitType)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' list of 64bit double
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Double), ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Double)
        Dim temp As Double
        For i = 0 To Count1 - 1
            ' Every element is read with the same inUnitType.
            Me.Read(inTag, temp, inUnitType)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Array of 64bit double
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Double, ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Double)
        Dim temp As Double
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' list of nullable double
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Double?),
                              ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Double?)
        Dim temp As Double?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            outValue.Add(temp)
        Next i
    End Sub


    ''' <summary>
    ''' like all these array of nullable double
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Double?, ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Double?)
        Dim temp As Double?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp, inUnitType)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' Reads a SortedList of Double pairs. The key is read with inKeyUnitType and the value
    ''' with inValueUnitType, so each side converts on its own.
    ''' </summary>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As SortedList(Of Double, Double),
                              ByVal inKeyUnitType As eDisplayUnitType, ByVal inValueUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New SortedList(Of Double, Double)
        Dim temp1 As Double
        Dim temp2 As Double
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1, inKeyUnitType)
            Me.Read(inTag, temp2, inValueUnitType)
            ' SortedList orders by key as entries are added, so stored order does not matter,
            ' but an equal key throws ArgumentException.
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' New dictionary of int32 doubles
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Integer, Double),
                              ByVal inUnitType As eDisplayUnitType)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, Double)
        Dim temp1 As Int32
        Dim temp2 As Double
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            ' Only the value carries a unit type; the Int32 key is read without conversion.
            Me.Read(inTag, temp2, inUnitType)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

#End Region

    ' int64 reading methods
    ''' <summary>
    ''' single long    value longer the 32bits in a single value
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int64)
        'Read the object
        ReadValue(inTag, outValue)
    End Sub

    ''' <summary>
    ''' single nullable long 64bit data
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Int64?)
        'reusing here, C+ has an extra assignment, the exsist flag.
        Dim somethingString As String = ""
        ' Same marker-then-value layout as Boolean?.
        Read(inTag, somethingString)
        Dim tmp As Int64
        If somethingString = CONST_SOMETHING_STRING Then
            Read(inTag, tmp)
            outValue = tmp
        Else
            outValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' list of Int64
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int64))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int64)
        Dim temp As Int64
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' array of Int64, long data, bigger the 32bit int
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int64)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int64)
        Dim temp As Int64
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' list (nullable int64)(used in im200 SerializeList) 
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As List(Of Int64?))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of Int64?)
        Dim temp As Int64?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' array of nullable Int64
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue() As Int64?)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of Int64?)
        Dim temp As Int64?
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' sortedlist(of Int64, Int64)
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As SortedList(Of Int64, Int64))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New SortedList(Of Int64, Int64)
        Dim temp1 As Int64
        Dim temp2 As Int64
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            Me.Read(inTag, temp2)
            ' SortedList sorts on Add; a repeated key throws ArgumentException.
            outValue.Add(temp1, temp2)
        Next i
    End Sub


    ''' <summary>
    ''' Dictionary of int32 and int64
    ''' </summary>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(ByVal inTag As String, ByRef outValue As Dictionary(Of Integer, Int64))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, Int64)
        Dim temp1 As Int32
        Dim temp2 As Int64
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            ' Neither the Int32 key nor the Int64 value has a flag; a repeated key throws
            ' ArgumentException.
            Me.Read(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ' enaum reading methods

    ''' <summary>
    ''' single enum    enums are used for readdable limited selections (mock boolens or tristates used in ZENLELIX projects) 
    ''' and to control case checks. C+ can deal with enums that are composed of enums and are setable  by | or operations.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadEnum(Of T)(ByVal inTag As String, ByRef outValue As T)
        ' The enum is stored as a plain Int32 under inTag with no existence flag. The writer
        ' must store it the same way for the following tags to line up.
        Dim tmp As Int32 = 0    'tmp value
        Read(inTag, tmp)
        ' IsDefined is false for combined flag values, e.g. 3 on an enum defining only 1 and
        ' 2, so such combinations fall back to the first GetValues entry. That entry is the
        ' lowest unsigned value, and an enum with no members throws IndexOutOfRangeException.
        ' Because tmp is boxed as Int32, IsDefined throws ArgumentException for an enum whose
        ' underlying type is not Int32, and for a T that is not an enum at all, since T
        ' carries no constraint.
        If [Enum].IsDefined(GetType(T), tmp) Then
            outValue = CType([Enum].ToObject(GetType(T), tmp), T)
        Else
            'just use the first one as default
            outValue = [Enum].GetValues(GetType(T))(0)
        End If
    End Sub

    ''' <summary>
    ''' List of enum variables
    ''' </summary>
    ''' <typeparam name="T">enum type</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadEnum(Of T)(ByVal inTag As String, ByRef outValue As List(Of T))
        ' Lists and dictionaries of enums do carry the existence flag and count; only the
        ' elements are bare Int32 values.
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of T)
        Dim temp As T
        For i = 0 To Count1 - 1
            Me.ReadEnum(Of T)(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Dictionary of enums
    ''' </summary>
    ''' <typeparam name="T">enum type</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadEnum(Of T)(ByVal inTag As String, ByRef outValue As Dictionary(Of Integer, T))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, T)
        Dim tmp1 As Integer
        Dim tmp2 As T
        For i = 0 To Count1 - 1
            ' The key comes first, then the enum value, both under inTag. A repeated key makes
            ' Dictionary.Add throw ArgumentException while outValue already holds the entries
            ' read so far.
            Me.Read(inTag, tmp1)
            Me.ReadEnum(Of T)(inTag, tmp2)
            outValue.Add(tmp1, tmp2)
        Next i
    End Sub

    ''' <summary>
    ''' For legacy conversion from C+ to C# code, C+ enums can be written as strings. These two functions were discussed previously
    ''' regarding type safety  and were switched to enums. The idea about delevery the enum as a string was a simpler re-implimentation,
    ''' mainly because some enums changed names. The solution was to write the warious names the the enum can take (with obfuscation 
    ''' or Japenece of other multilingual conversions. Priority numbers allow a single outputting name in other languagues but accepts
    ''' the multiple enum names that can be read.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadEnumStr(Of T)(ByVal inTag As String, ByRef outValue As T)
        Dim tmp As String = ""
        Read(inTag, tmp)
        Dim values = [Enum].GetValues(GetType(T))
        ' An absent string (existence flag false) gives the first entry of GetValues.
        ' GetValues sorts by unsigned value, not declaration order, so for members -1, 0 and 1
        ' that entry is 0.
        If tmp Is Nothing Then
            'just use the first one as default
            outValue = values(0)
        Else
            For Each e As [Enum] In values
                If e.ToString() = tmp Then
                    outValue = CType([Enum].ToObject(GetType(T), e), T)
                    Return
                End If
            Next
            ' Only the first attribute on each member is looked at. Members without the
            ' attribute are skipped in this pass.
            For Each e As [Enum] In values
                Dim attrs = CType(e.GetType().GetField(e.ToString()).
                       GetCustomAttributes(GetType(ZENLELIX.FileOps.cEnumObfuscationAttribute), False), ZENLELIX.FileOps.cEnumObfuscationAttribute())
                If attrs IsNot Nothing AndAlso attrs.Length > 0 Then
                    If attrs(0).EnumName = tmp Then
                        outValue = CType([Enum].ToObject(GetType(T), e), T)
                        Return
                    End If
                End If
            Next
            ' If no pass matches, outValue keeps whatever the caller passed in, so a preset
            ' value acts as the default.
            If IsNumeric(tmp) Then
                ' CType rounds a fractional string such as "2.5" to 2 (banker's rounding). It
                ' throws OverflowException for a number outside the Int32 range.
                Dim v = CType(tmp, Int32)
                ' A number that is not a defined member also leaves outValue unchanged.
                If [Enum].IsDefined(GetType(T), v) Then outValue = CType([Enum].ToObject(GetType(T), v), T)
            End If
        End If
    End Sub


#Region " iSerializableObj types "

    ''' <summary>
    ''' Read single objects
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String, ByRef outValue As T)
        'Now read the object
        ReadStart(inTag)
        'Make the object
        Dim newObj As New T
        ' T is constrained to Structure, so the interface call fills newObj itself. Passing it
        ' through an iSerializableObj variable first would box a copy, and the read fields
        ' would land in that copy.
        newObj.Deserialize(Me)
        ' A single struct has no existence flag. It is always present between ReadStart and
        ' ReadEnd, and Deserialize must consume exactly the struct's own data.
        ReadEnd(inTag)
        ' Assigned only after ReadEnd, so an exception leaves the caller's value untouched.
        outValue = newObj
    End Sub

    ''' <summary>
    ''' Read lists of objects
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String,
                                                                     ByRef outValue As List(Of T))
        ' Lists of structs do get a flag and count; each element is then its own
        ' ReadStart/ReadEnd block under inTag.
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of T)
        For i = 0 To Count1 - 1
            Dim temp As New T
            Me.Read(Of T)(inTag, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' Read an array of objects
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String, ByRef outValue() As T)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of T)
        For i = 0 To Count1 - 1
            Dim temp As New T
            Me.Read(Of T)(inTag, temp)
            items.Add(temp)
        Next i
        ' A count of 0 gives a zero-length array; only a false flag gives Nothing.
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' Read Dictionaries of objects
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String,
                                                                     ByRef outValue As Dictionary(Of Integer, T))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, T)
        Dim temp1 As Integer
        Dim temp2 As T
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = New T
            Me.Read(Of T)(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' Read for Dictionary with nested list
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String,
                                                                     ByRef outValue As Dictionary(Of Integer, List(Of T)))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, List(Of T))
        Dim temp1 As Integer
        Dim temp2 As List(Of T)
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = New List(Of T)
            ' The new list is replaced by the nested read, so a value may be Nothing when the
            ' nested flag was false.
            Me.Read(Of T)(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' Reads a dictionary keyed by Int32 whose values are dictionaries of structs. Each inner
    ''' dictionary repeats the flag, count and key/struct layout under the same inTag.
    ''' </summary>
    Public Overloads Sub Read(Of T As {Structure, iSerializableObj})(ByVal inTag As String,
                                                                     ByRef outValue As Dictionary(Of Integer, Dictionary(Of Integer, T)))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, Dictionary(Of Integer, T))
        Dim temp1 As Integer
        Dim temp2 As Dictionary(Of Integer, T)
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = New Dictionary(Of Integer, T)
            Me.Read(Of T)(inTag, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

#End Region


#Region " Non-Default constructor types "

    ''' <summary>
    ''' Read simple objects with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue As T)
        'Now read the object
        ReadStart(inTag)

        ' For a single object the existence flag is read after ReadStart, inside the object's
        ' own block. Collections read it before anything else.
        If Not ValueExists(inTag) Then
            outValue = Nothing
        Else
            ' A stored id of -1 also means no object; both routes give Nothing.
            Dim classTypeTag As Int32 = -1
            Read(inTag, classTypeTag)
            If classTypeTag <> -1 Then
                Dim typ As Type = Nothing
                ' inObjFact maps the id to a concrete Type. A False return yields Nothing, and
                ' Deserialize is not called.
                If inObjFact(classTypeTag, typ) Then
                    ' Activator.CreateInstance needs a public parameterless constructor on
                    ' typ. DirectCast throws InvalidCastException when typ is not a T.
                    outValue = DirectCast(Activator.CreateInstance(typ), T)
                    ' outValue is set before Deserialize runs, so if Deserialize throws, the
                    ' caller holds a partly read object.
                    outValue.Deserialize(Me)
                Else
                    outValue = Nothing
                End If
            Else
                outValue = Nothing
            End If
        End If
        ' ReadEnd is reached on every path that does not throw, keeping each ReadStart matched
        ' whether or not an object was built.
        ReadEnd(inTag)
    End Sub

    ''' <summary>
    ''' Read Lists of simple object with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue As List(Of T))
        ' The flag and count sit outside any start/end block. Each element then has its own
        ' ReadStart/ReadEnd pair and its own existence flag under inTag.
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New List(Of T)
        For i = 0 To Count1 - 1
            ' Elements that come back Nothing (flag false, id -1 or unknown id) are still
            ' added, so the list length always equals the stored count.
            Dim temp As T = Nothing
            Me.ReadObj(inTag, inObjFact, temp)
            outValue.Add(temp)
        Next i
    End Sub

    ''' <summary>
    ''' read arrays of objects with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue() As T)
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        Dim items As New List(Of T)
        For i = 0 To Count1 - 1
            Dim temp As T = Nothing
            ' As with lists, Nothing elements keep their slot, so the array length equals the
            ' stored count.
            Me.ReadObj(inTag, inObjFact, temp)
            items.Add(temp)
        Next i
        outValue = items.ToArray()
    End Sub

    ''' <summary>
    ''' read simple Dictionaries of objects with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T">Object type that implements ISerializableObjFact</typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue As Dictionary(Of Integer, T))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, T)
        Dim temp1 As Integer
        Dim temp2 As T
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = Nothing
            ' A Nothing object is stored against its key just like a real one.
            Me.ReadObj(inTag, inObjFact, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' Read Dictionaries of lists of simple objects with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue As Dictionary(Of Integer, List(Of T)))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, List(Of T))
        Dim temp1 As Integer
        Dim temp2 As List(Of T)
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = New List(Of T)
            ' The new list is replaced by the nested read, which sets it to Nothing when its
            ' own flag says absent. Its count is read from inTag & CONST_COUNT_TAG, the same
            ' tag the outer count used.
            Me.ReadObj(inTag, inObjFact, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

    ''' <summary>
    ''' Read Dictionares of Dictionires of simple objects with no, or public null contstructor.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="inTag"></param>
    ''' <param name="inObjFact"></param>
    ''' <param name="outValue"></param>
    ''' <remarks></remarks>
    Public Sub ReadObj(Of T As {Class, iSerializableObj})(ByVal inTag As String,
                                                          ByVal inObjFact As cSerializerFactory.GetSerializedObjType,
                                                          ByRef outValue As Dictionary(Of Integer,
                                                                                         Dictionary(Of Integer, T)))
        If Not ValueExists(inTag) Then
            outValue = Nothing
            Return
        End If
        Dim Count1 As Integer
        Read(inTag & CONST_COUNT_TAG, Count1)
        outValue = New Dictionary(Of Integer, Dictionary(Of Integer, T))
        Dim temp1 As Integer
        Dim temp2 As Dictionary(Of Integer, T)
        For i = 0 To Count1 - 1
            Me.Read(inTag, temp1)
            temp2 = New Dictionary(Of Integer, T)
            ' Each inner dictionary repeats the flag, count and key/object layout under the
            ' same inTag and may come back Nothing.
            Me.ReadObj(inTag, inObjFact, temp2)
            outValue.Add(temp1, temp2)
        Next i
    End Sub

#End Region

End Class
