''' <summary>
''' Selects how target paths are built; NotSet is the zero default.
''' </summary>
Public Enum TargetPathMethod
  NotSet = 0
  RecurseOriginatingPath
  NoPathRecursion
End Enum
