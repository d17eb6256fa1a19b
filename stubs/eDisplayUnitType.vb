' Stand-in for the maker's ZENLELIX.Units library, which can't be had here: only what the serializer calls.
Namespace ZENLELIX.Units
  ''' <summary>
  ''' The unit kind of a Single or Double value.
  ''' </summary>
  Public Enum eDisplayUnitType
    Unitless
    Length
    Force
  End Enum
End Namespace
