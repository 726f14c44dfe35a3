Imports MySql.Data.MySqlClient

''' <summary>Parámetro de configuración: un valor por nombre (y sucursal; 0 = todas).</summary>
Partial Public Class parametro
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property valor As String
    Public Property descripcion As String
    Public Property sucursal_id As Integer
    Public Property acceso As Integer
    Public Property modulo As String

    ''' <summary>El valor del parámetro de la sucursal; si no existe, guarda el valor por defecto y lo devuelve.</summary>
    Public Shared Function GetValor(nombre As String, valorDefecto As String, descripcion As String, sucursal_id As Integer,
                                    Optional acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.Sistema, Optional modulo As String = "") As String
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim p As New parametro
        If p.FillBy(conn, "nombre", nombre, "sucursal_id", sucursal_id) Then Return p.valor
        p = New parametro With {.nombre = nombre, .valor = If(valorDefecto, ""), .descripcion = If(descripcion, ""),
                                .sucursal_id = sucursal_id, .acceso = acceso, .modulo = If(modulo, "")}
        p.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
        ClsEnumerados.Instancia.lst_Parametros.Add(p)
        Return p.valor
    End Function

    ''' <summary>El valor del parámetro general; si no existe, guarda el valor por defecto y lo devuelve.</summary>
    Public Shared Function GetValor(nombre As String, valorDefecto As String, descripcion As String,
                                    Optional acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.Sistema, Optional modulo As String = "") As String
        Return GetValor(nombre, valorDefecto, descripcion, 0, acceso, modulo)
    End Function

    ''' <summary>El valor del parámetro general, con su valor por defecto.</summary>
    Public Shared Function GetValor(nombre As String, valorDefecto As String) As String
        Return GetValor(nombre, valorDefecto, "")
    End Function

    ''' <summary>El valor guardado del parámetro, de la sucursal de la sesión o general; "" si no existe. No lo crea.</summary>
    Public Shared Function GetValor(nombre As String, porSucursal As Boolean) As String
        Dim p As New parametro
        Dim sucursalId = If(porSucursal, ClsVariablesSesion.Instancia.Sucursal.id, 0)
        If p.FillBy(ClsVariablesSesion.Instancia.getConn, "nombre", nombre, "sucursal_id", sucursalId) Then Return p.valor
        Return ""
    End Function
End Class
