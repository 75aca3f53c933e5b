''' <summary>
''' Describes one file copy: its source and target paths, plus the rule applied when the target
''' already exists.
''' </summary>
Public Interface ILocalFileCopy
  Enum ActionIfTargetExists
    NotSet = 0
    Skip
    CopyIfSourceIsNewer
    OverwriteTarget
  End Enum

  ReadOnly Property SourceFilePath As String
  ReadOnly Property TargetFilePath As String
  ReadOnly Property CopyAction As ActionIfTargetExists

End Interface
