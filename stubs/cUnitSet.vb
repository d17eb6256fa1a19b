' Stand-in for the maker's ZENLELIX.Units library, which can't be had here: only what the serializer calls.
Namespace ZENLELIX.Units
  ''' <summary>
  ''' A set of units: for each unit type, the scale from the internal unit to this set's unit.
  ''' </summary>
  Public Class cUnitSet

    Private m_Factors As New Dictionary(Of eDisplayUnitType, Double)

    ''' <summary>
    ''' The scale from the internal unit to this set's unit, 1 where not set.
    ''' </summary>
    Public Property Factor(ByVal inUnitType As eDisplayUnitType) As Double
      Get
        Dim value As Double
        If Not Me.m_Factors.TryGetValue(inUnitType, value) Then value = 1
        Return value
      End Get
      Set(ByVal value As Double)
        Me.m_Factors(inUnitType) = value
      End Set
    End Property

  End Class
End Namespace
