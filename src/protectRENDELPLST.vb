' The order dialog that SpOrderTrialPoly (protectPLST.merendelo) opens: it shows the request code
' to be sent with an order.
Public Class protectRENDELPLST
    Inherits Form

    Friend Label1 As New Label With {.Name = "Label1", .AutoSize = True, .Location = New Point(12, 12)}
    Friend Label15 As New Label With {.Name = "Label15", .AutoSize = True, .Location = New Point(12, 40)}
    Friend TextBox9 As New TextBox With {.Name = "TextBox9", .Location = New Point(12, 68), .Width = 420}
    Friend TextBox11 As New TextBox With {.Name = "TextBox11", .Location = New Point(12, 100), .Width = 420}

    Public Sub New()
        Text = "Order"
        ClientSize = New Size(444, 136)
        Controls.AddRange({Label1, Label15, TextBox9, TextBox11})
    End Sub
End Class
