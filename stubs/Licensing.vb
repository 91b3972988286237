' Plain stand-in for the FENROTOR_World licence library, not that library: it always refuses,
' makes no key and grants no trial.
Namespace FENROTOR_World
Public Class Licensing
    Private Const Refused As String = "Licence refused by the stand-in."
    Public Function CheckLicenseOrTrial(option1 As Boolean, option2 As Integer, option3 As Boolean) As String
        Return Refused
    End Function
    Public Function EnterActivationKey(prompt As String, key As Long) As String
        Return Refused
    End Function
End Class
End Namespace
