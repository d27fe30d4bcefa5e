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
End Enum
