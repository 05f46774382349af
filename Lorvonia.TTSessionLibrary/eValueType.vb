' Marks a value as incorrect, absent or correct using -1, 0 and 1.
Option Strict On

Public Enum eValueType
  Incorrect = -1
  NoValue = 0
  Correct = 1
End Enum
