''' <summary>
''' The licence of the stand-ins for the BRE wind and pressure-coefficient components. They
''' answer unlicensed until Register is called, which only a test does; nothing in the program
''' sets it.
''' </summary>
Public Class StandInLicence

    Private Shared _registered As Boolean

    Public Shared Sub Register()
        _registered = True
    End Sub

    Public Shared Sub Unregister()
        _registered = False
    End Sub

    Friend Shared ReadOnly Property Registered() As Boolean
        Get
            Return _registered
        End Get
    End Property

End Class
