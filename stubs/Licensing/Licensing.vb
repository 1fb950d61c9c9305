''' <summary>
''' Stand-in for the maker's licence component (SollaRio.Licensing), which does not ship with
''' this project. It always refuses: no key, date or setting makes IsValid return True.
''' </summary>
Public Class Licensing

    Public Class RegistrationKey
        Private theKey As String

        Public Sub New(ByVal key As String)
            theKey = key
        End Sub

        Public Function IsValid(ByVal appId As Integer) As Boolean
            Return False
        End Function
    End Class

End Class
