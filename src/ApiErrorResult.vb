''' <summary>
''' Declares no members; callers pass a fresh instance to each Post job.
''' </summary>
Public Class ApiErrorResult
End Class
