''' <summary>
''' Owner-drawn ComboBox that draws a separator line above its last item ("Create new scheme").
''' Needs DrawMode OwnerDrawVariable.
''' </summary>
Public Class ComboWLine
    Inherits System.Windows.Forms.ComboBox

    Private Const cNewItem As String = "Create new scheme"
    ''' <summary>Extra height of the last item; the line is drawn in the middle of it.</summary>
    Private Const cLineSpace As Integer = 5

    ' Items are measured as they are added, when the one being added is always the last, so the
    ' text is checked too; otherwise each first-added item would be measured taller.
    Private Function HasLine(ByVal index As Integer) As Boolean
        Return index >= 0 AndAlso index = Items.Count - 1 AndAlso GetItemText(Items(index)) = cNewItem
    End Function

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        If HasLine(e.Index) Then e.ItemHeight += cLineSpace
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)

        Dim textBounds As Rectangle = e.Bounds

        ' The edit portion of the control gets no line.
        If (e.State And DrawItemState.ComboBoxEdit) = 0 AndAlso HasLine(e.Index) Then
            Dim lineY As Integer = e.Bounds.Top + cLineSpace \ 2
            Using back As New SolidBrush(Me.BackColor)
                e.Graphics.FillRectangle(back, e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cLineSpace)
            End Using
            e.Graphics.DrawLine(SystemPens.GrayText, e.Bounds.Left + 2, lineY, e.Bounds.Right - 3, lineY)
            textBounds = New Rectangle(e.Bounds.Left, e.Bounds.Top + cLineSpace, e.Bounds.Width, e.Bounds.Height - cLineSpace)
        End If

        Using back As New SolidBrush(e.BackColor)
            e.Graphics.FillRectangle(back, textBounds)
        End Using

        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Using fore As New SolidBrush(e.ForeColor), fmt As New StringFormat(StringFormatFlags.NoWrap)
                fmt.LineAlignment = StringAlignment.Center
                fmt.Trimming = StringTrimming.EllipsisCharacter
                e.Graphics.DrawString(GetItemText(Items(e.Index)), Me.Font, fore, textBounds, fmt)
            End Using
        End If

        If (e.State And DrawItemState.Focus) <> 0 AndAlso (e.State And DrawItemState.NoFocusRect) = 0 Then
            ControlPaint.DrawFocusRectangle(e.Graphics, textBounds, e.ForeColor, e.BackColor)
        End If

        MyBase.OnDrawItem(e)

    End Sub

End Class
