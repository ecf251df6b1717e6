' Two integer-coded modes, valued zero and one, visible only within this assembly.
Option Explicit On

Friend Enum Draw3dMode As Integer
    UseThk = 0
    UseSol = 1
End Enum
