' Names question kinds by fixed integer codes.
Option Strict On

Public Enum eQuestionType
    Unknown = 0
    SingleResponse = 1
    MultiResponse = 2
    M2M = 3
    ShortAnswer = 4
    Essay = 5
    Matching = 6
    Numeric = 7
    ''' <summary>
    ''' This is hexadecimal nine, so no member has value eight.
    ''' </summary>
    PriorityRanking = &H9

    M2MLegacy = 1000
End Enum
