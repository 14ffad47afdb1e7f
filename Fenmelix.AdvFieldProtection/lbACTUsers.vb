''' <summary>
''' ListBox filled with the database users, filtered by role and by active state.
''' </summary>
Public Class lbACTUsers
    Inherits System.Windows.Forms.ListBox

    ''' <summary>
    ''' All seven flags default to True, so an unconfigured list shows every user in the five known
    ''' roles.
    ''' </summary>
    Public Property ShowAdministratorRole As Boolean = True
    Public Property ShowManagerRole As Boolean = True
    Public Property ShowStandardRole As Boolean = True
    Public Property ShowRestrictedRole As Boolean = True
    Public Property ShowBrowseRole As Boolean = True
    Public Property ShowActiveUsers As Boolean = True
    Public Property ShowInactiveUsers As Boolean = True

    ''' <summary>
    ''' Adds the matching users to Items as User objects. Items is not cleared first.
    ''' </summary>
    Public Sub Populate(ByVal ACTAPP As Act.UI.ActApplication)

        ' Without a host application the list is left unchanged.
        If ACTAPP Is Nothing Then Exit Sub

        Dim user As Act.Framework.Users.User
        For Each user In ACTAPP.ActFramework.Users.Users
            If ShowRole(user.Role) Then
                ' A user is added only when its role passes ShowRole and the flag for its state is
                ' set; with both state flags False nothing is added.
                If (user.Active AndAlso ShowActiveUsers) OrElse (Not user.Active AndAlso ShowInactiveUsers) Then
                    Items.Add(user)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Maps each of the five known roles to its flag; any other role value returns False, so such
    ''' users never appear.
    ''' </summary>
    Private Function ShowRole(ByVal role As Act.Framework.Users.Role) As Boolean
        Select Case role
            Case Act.Framework.Users.Role.Administrator
                Return ShowAdministratorRole
            Case Act.Framework.Users.Role.Manager
                Return ShowManagerRole
            Case Act.Framework.Users.Role.Standard
                Return ShowStandardRole
            Case Act.Framework.Users.Role.Restricted
                Return ShowRestrictedRole
            Case Act.Framework.Users.Role.Browse
                Return ShowBrowseRole
            Case Else
                Return False
        End Select
    End Function

End Class
