' Defines four ordered integer levels, valued zero through three in declaration order.
Namespace App
    Friend Enum Tier As Integer
        Primary = 0
        Secondary = 1
        Tertiary = 2
        Quaternary = 3
    End Enum
End Namespace
