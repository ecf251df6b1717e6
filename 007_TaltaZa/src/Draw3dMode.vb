''' <summary>
''' Two mode values visible only within the assembly: UseThk is 0 and UseSol is 1.
''' </summary>
Friend Enum Draw3dMode
    UseThk = 0
    UseSol = 1
End Enum
