''' <summary>
''' Stores clsOborot entries via the inherited Add_new, each keyed as "k" followed by its NSCH and
''' OperDate concatenated.
''' </summary>
Public Class colOborot : Inherits clsO
    Public SchetList As String
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub DBGet()
    End Sub
    Public Function Add(ByVal objOborot As clsOborot) As Boolean
        With objOborot
            Add = Add_new("k" & .NSCH & .OperDate, objOborot)
        End With
    End Function
End Class
