Imports MySql.Data.MySqlClient

Partial Public Class salutacion
    ''' <summary>Asunto y texto del mail de la plantilla.</summary>
    Public Property asunto As String
    Public Property texto As String
End Class

Partial Public Class comunicacion_linea
    Public Shared Function FillListByEntidad(entidadId As Integer, conn As MySqlConnection) As List(Of comunicacion_linea)
        Return FillListBy(Of comunicacion_linea)(conn, "entidad_id", entidadId)
    End Function
End Class

''' <summary>Tarea que sale de una línea de comunicación con una entidad.</summary>
Partial Public Class tarea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comunicacion_linea_id As Integer
    Public Property entidad_id As Integer
    Public Property estado As String
    Public Property descripcion As String
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
End Class

Partial Public Class salutacion
    ''' <summary>El tipo de envío de la plantilla (FACTURA CLIENTE, PRESUPUESTO...).</summary>
    Public Property tipo As String

    ''' <summary>La plantilla del tipo (la primera), o Nothing.</summary>
    Public Shared Function getPlantilla(tipoPlantilla As String) As salutacion
        Return FillListBy(Of salutacion)(ClsVariablesSesion.Instancia.getConn, "tipo", tipoPlantilla).FirstOrDefault
    End Function
End Class

Partial Public Class salutacion_linea
    Public Property salutacion_id As Integer
    Public Property fecha_salutacion As Date
    Public Property vEnviado As Boolean
End Class
