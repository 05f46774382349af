' Names bullet and numbering styles as fixed integer values zero to five.
Option Strict On

Public Enum eBulletStyle
    Normal = 0
    Zero = 1
    UpperAlpha = 2
    LowerAlpha = 3
    UpperRoman = 4
    LowerRoman = 5
End Enum
