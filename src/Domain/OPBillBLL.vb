Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPBillBLL
        Public Function GetDoctor(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCustomer(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDoctor(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPCustomer(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPSalutation(ByVal condition As String, ByVal orderBy As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPPattype(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDiscountAuthority(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRPDiscountCategory(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetConsoleBillDetail(ByVal opcSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Get_BillList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Get_BillRefundList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOPBill(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDueCollectionDetailsForPrint(ByVal opcSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmployeeWiseDetails(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAppointmentDetails(ByVal hoCode As String, ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientAppointmentNotes(ByVal bookingSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
