''' <summary>
''' Declares a public class that has no members, state, or behavior yet.
''' </summary>
Public Class NetworkPanel

End Class
