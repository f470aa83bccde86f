Namespace ExcelMerge
Partial Class main
    Inherits System.Windows.Forms.Form

End Class
End Namespace
