' Placeholder declarations, to be replaced by the real types (issue 3).
Public Enum TimestampResolution : X : End Enum
Public Enum TimestampAlgorithm : X : End Enum
