''' <summary>
''' Friend value type pairing two integers, ID and Number, each zero by default.
''' </summary>
Friend Structure VeltatroOperation
    Public Property ID As Integer
    Public Property Number As Integer
End Structure
