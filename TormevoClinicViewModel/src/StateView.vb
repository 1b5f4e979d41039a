''' <summary>States whose agencies get screens of their own (StateAgency.StateID, the state's FIPS code).</summary>
Public Enum StateView
    Alabama = 1
End Enum
