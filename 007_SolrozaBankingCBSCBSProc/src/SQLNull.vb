''' <summary>
''' The value a numeric field holds when its column is null: the Fill routines load a null
''' column as 0, and write a field equal to this value back as DBNull (bCustomer.FillRs).
''' </summary>
Friend NotInheritable Class SQLNull
    Public Const Int16 As Short = 0
    Public Const Int32 As Integer = 0
    Public Const Dec As Decimal = 0D
End Class
