' These routines walk Windows Forms control trees to find ACT field controls and plugin controls.
' ScanForFieldControl and GetControlByType search depth-first, stop at the first hit and pass the
' result back through a ByRef argument that should be Nothing on entry. ScanForControl matches a
' control first by its full type name, taken from the contact, company or group list that fits the
' field's entity, and then by the field name, which GetField reads late-bound. GetFenmelixControls
' collects every control whose module name starts with "fenmelix".
Imports System
Imports System.Reflection

Imports Act.Framework.ComponentModel
Imports Act.UI.PickList

Imports System.Windows.Forms


Public Class clsScan

    Public Shared Sub ScanForFieldControl(ByRef cbo As Object, ByVal Container As Control, ByVal Field As DBFieldDescriptor)
        If Container IsNot Nothing Then
            Dim c As Control

            For Each c In Container.Controls
                If ScanForControl(c, Field) IsNot Nothing Then
                    cbo = ScanForControl(c, Field)
                    Exit Sub
                End If

                ' Recurse into nested containers; the ByRef result set by the inner call tells
                ' this loop whether to stop.
                If c.Controls.Count > 0 Then
                    ScanForFieldControl(cbo, c, Field)
                    If cbo IsNot Nothing Then Exit Sub
                End If
              
            Next
        End If
    End Sub

    ''' <summary>
    ''' The picture that an earlier disable placed over cbo (its Tag is cbo's field wrapper), or a
    ''' new one.
    ''' </summary>
    Public Shared Function GetOverlay(ByVal cbo As Control) As PictureBox
        For Each c As Control In cbo.Parent.Controls
            ' c.Tag.LayoutControl is a late-bound access, so this file relies on Option Strict
            ' being off; the TypeOf checks limit it to the three combo box types.
            If TypeOf c Is PictureBox AndAlso (TypeOf c.Tag Is ContactComboBox OrElse TypeOf c.Tag Is CompanyComboBox OrElse TypeOf c.Tag Is GroupComboBox) AndAlso c.Tag.LayoutControl Is cbo Then Return c
        Next
        Return New PictureBox
    End Function

    Private Shared Function ScanForControl(ByVal c As Control, ByVal Field As DBFieldDescriptor) As Object
      

        Dim Contact() As String = {"Act.UI.PickList.NuPicklistControl", "Act.Framework.ComponentModel.ContactCheckBox", "Act.Framework.ComponentModel.ContactPictureBox", "Act.Framework.ComponentModel.ContactMemoControl"}
        Dim Company() As String = {"Act.UI.PickList.CompanyPicklistControl", "Act.Framework.ComponentModel.CompanyCheckBox", "Act.Framework.ComponentModel.CompanyPictureBox", "Act.Framework.ComponentModel.CompanyMemoControl"}
        Dim Group() As String = {"Act.UI.PickList.GroupPicklistControl", "Act.Framework.ComponentModel.GroupCheckBox", "Act.Framework.ComponentModel.GroupPictureBox", "Act.Framework.ComponentModel.GroupMemoControl"}
        Dim Types() As String

        Dim cbo As Object = c
        Dim i As Integer
        Dim f As DBFieldDescriptor


        ' The field's descriptor type picks one of the three name lists; any other descriptor
        ' makes the function return Nothing.
        If (TypeOf Field Is Act.Framework.Contacts.ContactFieldDescriptor) Then
            Types = Contact
        ElseIf (TypeOf Field Is Act.Framework.Companies.CompanyFieldDescriptor) Then
            Types = Company
        ElseIf (TypeOf Field Is Act.Framework.Groups.GroupFieldDescriptor) Then
            Types = Group
        Else
            Exit Function
        End If

        ' The bound is taken from Contact, but all three lists hold four names, so the loop covers
        ' whichever list Types refers to.
        For i = 0 To Contact.GetUpperBound(0)
            ' Full type names are compared ignoring case, so a subclass of one of these types does
            ' not match.
            If c.GetType.ToString.ToLower = Types(i).ToLower Then

                f = GetField(cbo)

                If f IsNot Nothing Then
                    If f.Name = Field.Name Then
                        ScanForControl = cbo
                        Exit For
                    End If
                End If

            End If
        Next

    End Function

    ''' <summary>
    ''' Each entity's descriptor property is tried late-bound in turn; a control lacking the
    ''' property throws and the next one is tried, and if all three fail the function returns
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetField(ByVal cbo As Object) As DBFieldDescriptor
        Try
            Return cbo.ContactFieldDescriptor
        Catch ex As Exception
            Try
                Return cbo.CompanyFieldDescriptor
            Catch ex2 As Exception
                Try
                    Return cbo.GroupFieldDescriptor
                Catch ex3 As Exception

                End Try
            End Try
        End Try
    End Function

    Public Shared Sub GetControlByType(ByRef cbo As Object, ByVal Container As Control, ByVal ControlType As String, ByVal ControlName As String)
        Dim c As Control

        ' An already-set result stops the search at once, which also ends the outer loops after a
        ' nested hit.
        If cbo Is Nothing Then
            If Container IsNot Nothing Then

                For Each c In Container.Controls
                    If CheckControl(c, ControlType, ControlName) Then
                        cbo = c
                        Exit Sub
                    End If

                    If c.Controls.Count > 0 Then
                        GetControlByType(cbo, c, ControlType, ControlName)
                        If cbo IsNot Nothing Then Exit Sub
                    End If
                Next

            End If
        End If

    End Sub

    Private Shared Function CheckControl(ByVal c As Control, ByVal ControlType As String, ByVal ControlName As String) As Boolean
        If c IsNot Nothing Then
            ' The short type name must match exactly, case included, as must the control name; any
            ' mismatch falls through to the Boolean default of False.
            If c.GetType.Name = ControlType Then
                If c.Name = ControlName Then
                    Return True
                End If
            End If
        End If
    End Function

    Public Shared Function GetFenmelixControls(ByVal Container As Control) As ArrayList
        Dim arr As New ArrayList
        ScanContainer(arr, Container)
        Return arr
    End Function

    Private Shared Sub ScanContainer(ByRef arr As ArrayList, ByVal Container As Control)
        Dim c As Control

        If Container IsNot Nothing Then
            For Each c In Container.Controls
                ' A matched control's children are not scanned, so matches nested inside it are
                ' not collected.
                If IsFenmelix(c) Then
                    arr.Add(c)
                Else
                    If c.Controls.Count > 0 Then
                        ScanContainer(arr, c)
                    End If
                End If
            Next
        End If
    End Sub

    Private Shared Function IsFenmelix(ByVal c As Control) As Boolean
        ' The module name is lower-cased and must start with the text; otherwise the function
        ' falls through to False.
        If LCase(c.GetType.Module.Name).IndexOf("fenmelix") = 0 Then Return True

    End Function
End Class
