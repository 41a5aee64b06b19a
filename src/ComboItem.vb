''' <summary>
''' Pairs an integer ID with display text; ToString returns the text, so a list shows it while code
''' reads the ID.
''' </summary>
Public Class ComboItem
    Public ID As Integer
    Public Value As String

    Public Sub New(ByVal myID As Integer, ByVal myValue As String)
        ID = myID
        Value = myValue
    End Sub

    Public Overrides Function ToString() As String
        ToString = Value
    End Function
End Class
