' Stand-in for the sign-in (login) service: the staff member marked as signed in in the sample
' data is the user, for one session per run; no password is asked.
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Stubs

Namespace TALMEBEX.LoginController.Services

    Public Class LoginService
        Implements ILoginService
        Private Shared ReadOnly _sessionId As Guid = Guid.NewGuid()
        Private ReadOnly _data As SampleData

        Public Sub New()
            Me.New(SampleData.Current)
        End Sub

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Function GetStfpID() As Guid Implements ILoginService.GetStfpID
            Return (From staff In _data.Records("Staff") Where SampleData.Flag(staff(2)) Select SampleData.Id(staff(0))).FirstOrDefault()
        End Function

        Public Function GetSessionID() As Guid Implements ILoginService.GetSessionID
            Return _sessionId
        End Function

        Public Function GetUserNames() As Dictionary(Of Guid, String) Implements ILoginService.GetUserNames
            Return _data.Records("Staff").ToDictionary(Function(staff) SampleData.Id(staff(0)), Function(staff) staff(1))
        End Function
    End Class

End Namespace
