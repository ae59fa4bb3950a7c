Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads a user's menu rights from the usermenu table.
    ''' </summary>
    Public Class MenuBLL

        ''' <summary>
        ''' The user's rights in a module, one CMENU_UNIQUEID a row.
        ''' </summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parentMenu As String) As DataTable
            ' All four keys must match exactly. Each row returned is one right that the user
            ' holds, and an empty table means no rights for that module and menu type.
            Return DataAccess.GetDataTable("SELECT CMENU_UNIQUEID FROM usermenu WHERE HO_CODE = @HoCode AND US_CODE = @UserCode AND CMENU_MODULE = @Module AND CMENU_TYPE = @MenuType",
                New MySqlParameter("@HoCode", hoCode), New MySqlParameter("@UserCode", userCode), New MySqlParameter("@Module", moduleCode), New MySqlParameter("@MenuType", menuType))
        End Function

    End Class

End Namespace
