Namespace Cylaza.Mediware.CAS.Domain
    Public Class MenuBLL
        ''' <summary>The menus of the module and menu type that the user may open in the hospital.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parentMenu As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CMENU_UNIQUEID, CMENU_PARENT FROM MENURIGHTS WHERE US_CODE = @userCode AND MH_CODE = @hoCode AND MODULE_CODE = @moduleCode AND CMENU_TYPE = @menuType",
                "@userCode", userCode, "@hoCode", hoCode, "@moduleCode", moduleCode, "@menuType", menuType)
        End Function
    End Class
End Namespace
