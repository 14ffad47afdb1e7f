' Stand-in for the separate layout-controls add-on: two controls that a layout can place on a
' detail view. The field-protection add-on finds them by their module name.

''' <summary>A plain button placed on the layout; clicking it does nothing here.</summary>
Public Class WebButton
    Inherits Button

    Public Sub New()
        Size = New Size(120, 24)
    End Sub
End Class

''' <summary>A free text note shown on the layout.</summary>
Public Class NoteBox
    Inherits TextBox

    Public Sub New()
        Multiline = True
        Size = New Size(200, 40)
    End Sub
End Class
