Option Strict On

Public Enum eTPSessionCode
  'Codes < 1000 are positive messages or warnings, >= 1000 are errors
  Success = 0    'All processes completed successfully
  Unknown = 1     'There was an unknown error in the process
  LoadingSessionFile = 10 'Opening and Loading session File
  LoadingParticipantList = 11 'Opening and loading participant list from the session file
  LoadingQuestions = 12 'Opening and loading questions from the session file
  OnQuestion = 13
  OnParticipant = 14
  Scoring = 15
  CalculatingResults = 16
  ''' <summary>
  ''' New progress codes must stay below 1000 so the split by value still holds.
  ''' </summary>
  LoadingResponses = 17
  ''' <summary>
  ''' This is the first error code. Callers that test for a code of 1000 or more depend on new error
  ''' codes staying at 1001 or above.
  ''' </summary>
  NotSessionFile = 1001 'File is either not an XML file or does not comply with the general DraleZa Session file schema
  UnsupportedVersion = 1002 'The specific version of the Session file is not supported by this version of the library
  UnknownQuestionType = 1003 'The type of the question is not recognized by the library
  InvalidQuestionStructure = 1004 'The question does not conform to the schema
  UnknownXMLNode = 1005 'No node with a given name was found in the XML file
End Enum
