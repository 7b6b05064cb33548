Namespace Services
    Partial Public NotInheritable Class ConversionService
    End Class
End Namespace
