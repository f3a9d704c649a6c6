Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL
        ''' <summary>The consulting rooms of the hospital's OPD, with their engaged state.</summary>
        Public Function OProoms(ByVal hoCode As String, ByVal opdCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CRC_CODE, CRC_DESC, CRC_ALIAS, CRC_ENGAGED FROM CONSROOM WHERE MH_CODE = @hoCode AND OPDC_CODE = @opdCode ORDER BY CRC_CODE", "@hoCode", hoCode, "@opdCode", opdCode)
        End Function

        ''' <summary>The patient, doctor and visit that the room is engaged with.</summary>
        Public Function GetPatDocDetails(ByVal roomCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT V.PT_NO, V.DO_CODE, V.VSC_SLNO FROM CONSROOM R JOIN VISITDETL V ON V.VSC_SLNO = R.VSC_SLNO WHERE R.CRC_CODE = @roomCode", "@roomCode", roomCode)
        End Function

        ''' <summary>The patient's salutation, name and address.</summary>
        Public Function Pat_details(ByVal ptNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT S.SAC_DESC, P.PTC_PTNAME, P.PTC_LOADD1, P.PTC_LOADD2, P.PTC_LOADD3 FROM PATIENT P LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE WHERE P.PT_NO = @ptNo", "@ptNo", ptNo)
        End Function

        ''' <summary>The doctor's name.</summary>
        Public Function doc_details(ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DOC_NAME FROM DOCTOR WHERE DO_CODE = @doCode", "@doCode", doCode)
        End Function

        ''' <summary>The visits from fromDate to the end of toDate; doctor code "0" means every doctor. Text the page joins with + is never null.</summary>
        Public Function GetOutPatientListconsulting(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal userCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT V.VSC_SLNO, V.PT_NO, NVL(V.DO_CODE, '') AS DO_CODE, NVL(V.VSC_STATUS, ' ') AS VSC_STATUS, NVL(P.PTC_SEX, ' ') AS PTC_SEX," &
                " NVL(S.SAC_ALIAS, '') AS SAC_ALIAS, P.PTC_PTNAME AS PATIENTNAME, P.PTN_YEARAGE, D.DOC_NAME" &
                " FROM VISITDETL V JOIN PATIENT P ON P.PT_NO = V.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE" &
                " WHERE V.VSD_DATE >= @fromDate AND V.VSD_DATE < @toDate AND (@doCode = '0' OR V.DO_CODE = @doCode)" &
                " ORDER BY V.VSD_DATE",
                "@fromDate", fromDate.Date, "@toDate", toDate.Date.AddDays(1), "@doCode", doCode)
        End Function
    End Class
End Namespace
