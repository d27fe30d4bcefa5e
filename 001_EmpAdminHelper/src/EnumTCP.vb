Public Enum eTCPAntwortStatus
  Waiting
  Ok
  [Error]
End Enum
''' <summary>
''' Ok is 0, so an unassigned result reads as Ok rather than NoAnswer.
''' </summary>
Public Enum eTCPAntwortResult
  Ok
  [Error]
  NoAnswer
  ''' <summary>
  ''' Callers test a good answer under these names too; both are Ok.
  ''' </summary>
  Success = Ok
  Acknowledge = Ok
End Enum
