''' <summary>
''' ListView whose column widths can be locked against resizing by the user.
''' </summary>
Public Class ListViewWCombo
    Inherits System.Windows.Forms.ListView

    Private m_bAllowColumnResize As Boolean = True

    Public Property AllowColumnResize() As Boolean
        Get
            Return m_bAllowColumnResize
        End Get
        Set(ByVal value As Boolean)
            m_bAllowColumnResize = value
        End Set
    End Property

    Protected Overrides Sub OnColumnWidthChanging(ByVal e As ColumnWidthChangingEventArgs)
        ' Cancelling alone still lets the header track the drag, so the width is also reset.
        If Not m_bAllowColumnResize Then
            e.Cancel = True
            e.NewWidth = Me.Columns(e.ColumnIndex).Width
        End If

        MyBase.OnColumnWidthChanging(e)
    End Sub

End Class
