''' <summary>
''' A point of the plane, in the drawing's real-size millimetres.
''' </summary>
Public Structure Point
    Public ptX As Double
    Public ptY As Double
End Structure
