''' <summary>
''' Exception type that ConfigureDevice catches and treats as a failed configuration.
''' </summary>
Public Class GetChipVersionError : Inherits SystemException
  Public Sub New()
  End Sub

End Class
