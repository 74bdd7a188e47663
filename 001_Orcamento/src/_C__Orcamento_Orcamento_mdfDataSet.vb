''' <summary>
''' Typed DataSet of the Orcamento database. Prepara only creates it.
''' </summary>
Partial Public Class _C__Orcamento_Orcamento_mdfDataSet
    Inherits Global.System.Data.DataSet
End Class
