''' <summary>
''' A menu of the script: a title over a list of items, one of them selected. Up and Down move the
''' selection, wrapping round, and Return chooses the selected item.
''' </summary>
Public Class Menuz

    Public bMenuON As Boolean
    ' The selected item, 0 first, in the order the items were added.
    Public index As Integer

    Dim title As String
    Dim items As New List(Of Item)

    Private Class Item
        Public Text As String
        Public Additional As Object
        Public Description As String
    End Class

    Sub New(title As String, player As Player)
        Me.title = title
    End Sub

    ' The name identifies the item to the caller; the text and the additional value are shown.
    Public Sub addItem(name As String, text As String, additional As Object, description As String)
        items.Add(New Item With {.Text = text, .Additional = additional, .Description = description})
    End Sub

    ''' <summary>
    ''' Returns True when the key chooses the selected item.
    ''' </summary>
    Public Function keydown(key As Windows.Forms.Keys) As Boolean
        Select Case key
            Case Windows.Forms.Keys.Up
                index = (index + items.Count - 1) Mod items.Count
            Case Windows.Forms.Keys.Down
                index = (index + 1) Mod items.Count
            Case Windows.Forms.Keys.Return
                Return True
        End Select
        Return False
    End Function

    Public Sub updateAdditionalDescription(description As String, additional As Object)
        items(index).Description = description
        items(index).Additional = additional
    End Sub

    ' Draws the menu while it is on: the title, then each item, the selected one highlighted and
    ' followed by its description.
    Public Sub Tick(graphics As GTA.Graphics)
        If Not bMenuON Then Return

        Dim y As Single = 100
        DrawLine(graphics, y, title, Color.FromArgb(220, 20, 20, 20), Color.White)

        For i = 0 To items.Count - 1
            y += 30
            If i = index Then
                DrawLine(graphics, y, items(i).Text & items(i).Additional, Color.FromArgb(220, 230, 230, 230), Color.Black)
                If items(i).Description <> "" Then
                    y += 30
                    DrawLine(graphics, y, items(i).Description, Color.FromArgb(180, 0, 0, 0), Color.White)
                End If
            Else
                DrawLine(graphics, y, items(i).Text & items(i).Additional, Color.FromArgb(180, 0, 0, 0), Color.White)
            End If
        Next
    End Sub

    ' One line of the menu: its text on a band 30 high centred at y.
    Private Sub DrawLine(graphics As GTA.Graphics, y As Single, text As String, band As Color, colour As Color)
        graphics.DrawRectangle(170, y, 280, 30, band)
        graphics.DrawText(text, 40, y - 10, colour)
    End Sub

End Class
