Namespace Cylaza.Mediware.CAS.Domain
    Public Class RegistrationBLL
        Public Function GetDoctorsForConsulting(ByVal mhCode As String, ByVal sWord As String, ByVal dpCode As String, ByVal from As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorsession(ByVal sWord As String, ByVal mhCode As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorsConsultingRoom(ByVal consultDate As Date, ByVal mhCode As String, ByVal opdcCode As String, ByVal sWord As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetConsultDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsurance(ByVal sWord As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTPAbasedInsurance(ByVal tpaCode As String, ByVal sWord As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllScheme(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPolicy(ByVal insCode As String, ByVal tpaCode As String, ByVal sWord As String, ByVal poCode As String, ByVal tpaFlag As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTPANameOP(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Getrefhospital(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetrefDoctor(ByVal rhCode As String, ByVal sWord As String, ByVal defaultDoctor As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTaluk(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDistrict(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRegionDetails(ByVal sWord As String, ByVal column As String, ByVal maxRows As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMlcType(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRelations(ByVal sWord As String, ByVal saCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOccupation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAgent(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetComplementType(ByVal usCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
