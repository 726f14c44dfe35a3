Imports MySql.Data.MySqlClient

Partial Public Class salutacion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>Asunto y texto del mail de la plantilla.</summary>
    Public Property asunto As String
    Public Property texto As String

    ''' <summary>El tipo de envío de la plantilla (FACTURA CLIENTE, PRESUPUESTO...).</summary>
    Public Property tipo As String

    ''' <summary>La plantilla del tipo (la primera), o Nothing.</summary>
    Public Shared Function getPlantilla(tipoPlantilla As String) As salutacion
        Return FillListBy(Of salutacion)(ClsVariablesSesion.Instancia.getConn, "tipo", tipoPlantilla).FirstOrDefault
    End Function
End Class
