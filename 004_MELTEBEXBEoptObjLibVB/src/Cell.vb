''' <summary>
''' Holds an X and y integer pair; both fields are public and mutable.
''' </summary>
Public Structure Cell
    Dim X As Integer
    Dim y As Integer
    Sub New(Xval As Integer, Yval As Integer)
        X = Xval
        y = Yval
    End Sub
End Structure
