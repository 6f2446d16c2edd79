' Stand-in for the maker's licensing client, which can't be had here. It stands for a licence
' server that always refuses: Licensed and DemoVersion are False whatever is asked, so every
' render of the LineGraph control ends in its "not licensed for use" error.

''' <summary>
''' The outcome of a verification. The stand-in knows only a refusal.
''' </summary>
Public Enum ValidationStatus
    Refused
End Enum
Public Class ClientLicense
    Private mResourceName As String = ""
    Public Property ResourceName() As String
        Get
            Return mResourceName
        End Get
        Set(ByVal Value As String)
            mResourceName = Value
        End Set
    End Property
    ''' <summary>
    ''' Asks for the licence of ResourceName and is always refused.
    ''' </summary>
    Public Function VerifyLicense(ByVal ShowErrors As Boolean) As ValidationStatus
        Return ValidationStatus.Refused
    End Function
    Public ReadOnly Property Licensed() As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property DemoVersion() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
