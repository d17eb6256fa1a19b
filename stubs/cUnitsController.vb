' Stand-in for the maker's ZENLELIX.Units library, which can't be had here: only what the serializer calls.
Namespace ZENLELIX.Units
  ''' <summary>
  ''' Converts values from a base unit set into the current unit set.
  ''' </summary>
  Public Class cUnitsController

    Private m_BaseUnits As cUnitSet
    Private m_CurrentUnits As cUnitSet

    Public Sub New(ByVal inBaseUnits As cUnitSet)
      Me.m_BaseUnits = inBaseUnits
      Me.m_CurrentUnits = inBaseUnits
    End Sub

    ''' <summary>
    ''' Adds a unit set; with inMakeCurrent, values then convert into it.
    ''' </summary>
    Public Sub AddConsistentUnitSet(ByVal inUnitSet As cUnitSet, ByVal inMakeCurrent As Boolean)
      If inMakeCurrent Then Me.m_CurrentUnits = inUnitSet
    End Sub

    ''' <summary>
    ''' The value in the current set's unit of inUnitType.
    ''' </summary>
    Public Function ConvertToUnits(ByVal inValue As Double, ByVal inUnitType As eDisplayUnitType) As Double
      Return inValue * Me.m_CurrentUnits.Factor(inUnitType) / Me.m_BaseUnits.Factor(inUnitType)
    End Function

    Public Function ConvertToUnits(ByVal inValue As Single, ByVal inUnitType As eDisplayUnitType) As Single
      Return CSng(Me.ConvertToUnits(CDbl(inValue), inUnitType))
    End Function

  End Class
End Namespace
