Imports System.Data.Linq.Mapping
Partial Public Class DataClasses1DataContext
End Class
