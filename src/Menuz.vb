''' <summary>
''' A menu of the script: a title over a list of items, one of them selected. Up and Down move the
''' selection, wrapping round, and Return chooses the selected item.
''' </summary>
Public Class Menuz

    Public bMenuON As Boolean
    ' The selected item, 0 first, in the order the items were added.
    Public index As Integer

    Dim title As String
    Dim player As Player
    Dim items As New List(Of Item)

    Private Class Item
        Public Text As String
        Public Additional As Object
        Public Description As String
    End Class

    Sub New(title As String, player As Player)
        Me.title = title
        Me.player = player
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
        graphics.DrawRectangle(170, y, 280, 30, Color.FromArgb(220, 20, 20, 20))
        graphics.DrawText(title, 40, y - 10, Color.White)

        For i = 0 To items.Count - 1
            y += 30
            If i = index Then
                graphics.DrawRectangle(170, y, 280, 30, Color.FromArgb(220, 230, 230, 230))
                graphics.DrawText(items(i).Text & items(i).Additional, 40, y - 10, Color.Black)
                If items(i).Description <> "" Then
                    y += 30
                    graphics.DrawRectangle(170, y, 280, 30, Color.FromArgb(180, 0, 0, 0))
                    graphics.DrawText(items(i).Description, 40, y - 10, Color.White)
                End If
            Else
                graphics.DrawRectangle(170, y, 280, 30, Color.FromArgb(180, 0, 0, 0))
                graphics.DrawText(items(i).Text & items(i).Additional, 40, y - 10, Color.White)
            End If
        Next
    End Sub

End Class
