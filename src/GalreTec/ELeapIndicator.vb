''' <summary>
''' Four-member enumeration whose members take implicit values 0 through 3 in declaration order.
''' </summary>
Friend Enum ELeapIndicator
  NoWarning
  LastMinute61
  LastMinute59
  Alarm
End Enum
