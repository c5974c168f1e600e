''' <summary>
''' An empty class: it declares no fields, properties or methods.
''' </summary>
Public Class DAL_CacheDispose

End Class
