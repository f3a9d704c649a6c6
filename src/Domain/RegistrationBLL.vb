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
            Dim sql As String = "SELECT TALUK.TK_CODE AS Tk_Code, TALUK.TKC_DESC AS Tkc_Desc, DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc" &
                " FROM TALUK JOIN DISTRICT ON DISTRICT.DT_CODE = TALUK.DT_CODE JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE" &
                " WHERE UPPER(TALUK.TKC_DESC) LIKE '%' || UPPER(@sWord) || '%' ORDER BY TALUK.TKC_DESC"
            ' A maxRows of 0 lists every match.
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return Cylaza.Datalink.DataAccess.GetDataTable(sql, "@sWord", Convert.ToString(sWord), "@maxRows", maxRows)
        End Function

        Public Function GetDistrict(ByVal sWord As String, ByVal maxRows As Integer) As DataTable
            Dim sql As String = "SELECT DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc, NATIONALITY.NC_CODE, NATIONALITY.NCC_NATION" &
                " FROM DISTRICT JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = STATE.NC_CODE" &
                " WHERE UPPER(DISTRICT.DTC_DESC) LIKE '%' || UPPER(@sWord) || '%' ORDER BY DISTRICT.DTC_DESC"
            ' A maxRows of 0 lists every match.
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return Cylaza.Datalink.DataAccess.GetDataTable(sql, "@sWord", Convert.ToString(sWord), "@maxRows", maxRows)
        End Function

        Public Function GetRegionDetails(ByVal sWord As String, ByVal column As String, ByVal maxRows As Integer) As DataTable
            ' column "P" searches the pin code; "R", "" (or none) the region's name.
            Dim searched As String = If(column = "P", "REGION.RGC_PIN", "REGION.RGC_DESC")
            Dim sql As String = "SELECT REGION.RG_CODE AS Rg_Code, REGION.RGC_DESC AS Rgc_Desc, REGION.RGC_PIN AS Rgc_Pin, TALUK.TK_CODE AS Tk_Code, TALUK.TKC_DESC AS Tkc_Desc, DISTRICT.DT_CODE AS Dt_Code, DISTRICT.DTC_DESC AS Dt_Desc, STATE.ST_CODE AS St_Code, STATE.STC_DESC AS St_Desc" &
                " FROM REGION JOIN TALUK ON TALUK.TK_CODE = REGION.TK_CODE JOIN DISTRICT ON DISTRICT.DT_CODE = TALUK.DT_CODE JOIN STATE ON STATE.ST_CODE = DISTRICT.ST_CODE" &
                " WHERE UPPER(" & searched & ") LIKE '%' || UPPER(@sWord) || '%' ORDER BY " & searched
            ' A maxRows of 0 lists every match.
            If maxRows > 0 Then sql &= " LIMIT @maxRows"
            Return Cylaza.Datalink.DataAccess.GetDataTable(sql, "@sWord", Convert.ToString(sWord), "@maxRows", maxRows)
        End Function

        Public Function GetMlcType(ByVal sWord As String) As DataTable
            Return Cylaza.Datalink.DataAccess.GetDataTable("SELECT MLC_DESC, ML_CODE FROM MLCTYPE WHERE UPPER(MLC_DESC) LIKE '%' || UPPER(@sWord) || '%' ORDER BY MLC_DESC", "@sWord", Convert.ToString(sWord))
        End Function

        Public Function GetRelations(ByVal sWord As String, ByVal saCode As String) As DataTable
            ' A relation fits the salutation when either has no sex or both have the same; with no
            ' salutation chosen every relation fits.
            Return Cylaza.Datalink.DataAccess.GetDataTable("SELECT RELATION.REC_DESC AS Rec_Desc, RELATION.RE_CODE AS Re_Code FROM RELATION" &
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = @saCode" &
                " WHERE UPPER(RELATION.REC_DESC) LIKE '%' || UPPER(@sWord) || '%'" &
                " AND (RELATION.REC_SEX IS NULL OR SALUTATION.SAC_SEX IS NULL OR RELATION.REC_SEX = SALUTATION.SAC_SEX)" &
                " ORDER BY RELATION.REC_DESC", "@sWord", Convert.ToString(sWord), "@saCode", Convert.ToString(saCode))
        End Function

        Public Function GetOccupation(ByVal sWord As String) As DataTable
            Return Cylaza.Datalink.DataAccess.GetDataTable("SELECT OCC_DESC AS Occ_Desc, OC_CODE AS Oc_Code FROM OCCUPATION WHERE UPPER(OCC_DESC) LIKE '%' || UPPER(@sWord) || '%' ORDER BY OCC_DESC", "@sWord", Convert.ToString(sWord))
        End Function

        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Return Cylaza.Datalink.DataAccess.GetDataTable("SELECT BGC_NAME AS BGRPNAME, BG_CODE AS BLOODGROUPCODE, BGC_RHTYPE FROM BLOODGROUP WHERE UPPER(BGC_NAME) LIKE '%' || UPPER(@sWord) || '%' ORDER BY BGC_NAME", "@sWord", Convert.ToString(sWord))
        End Function

        Public Function GetAgent(ByVal sWord As String) As DataTable
            Return Cylaza.Datalink.DataAccess.GetDataTable("SELECT AGC_NAME AS Agc_Name, AG_CODE AS Ag_Code FROM AGENT WHERE UPPER(AGC_NAME) LIKE '%' || UPPER(@sWord) || '%' ORDER BY AGC_NAME", "@sWord", Convert.ToString(sWord))
        End Function

        Public Function GetComplementType(ByVal usCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
