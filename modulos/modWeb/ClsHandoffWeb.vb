Imports System.Security.Cryptography
Imports System.Text
Imports modEntities

''' <summary>
''' Pase de la sesión del escritorio a la web ERP: un ticket corto firmado con la clave que comparten
''' (parámetro "CLAVE HANDOFF WEB"), que la web canjea por su token.
''' </summary>
Public Class ClsHandoffWeb

    ''' <summary>El ticket para el alcance dado: base64(datos JSON) + "." + base64(HMAC-SHA256 de los datos). Vence en 2 minutos.</summary>
    Public Shared Function AcunarTicket(alcance As String) As String
        Dim vs = ClsVariablesSesion.Instancia
        Dim clave As String = parametro.GetValor("CLAVE HANDOFF WEB", "", "Clave compartida con la web ERP para firmar el pase de la sesión.", ClsEnumerados.Acceso.Administrador, "WEB")
        If String.IsNullOrWhiteSpace(clave) Then Throw New Exception("Falta configurar el parámetro CLAVE HANDOFF WEB.")
        Dim datos = Newtonsoft.Json.JsonConvert.SerializeObject(New With {alcance, .base = vs.getConn.Database, .usuario = vs.Usuario.entidad_id,
                                                                          .sucursal = If(vs.Sucursal Is Nothing, 0, vs.Sucursal.id), .vence = Date.UtcNow.AddMinutes(2)})
        Dim carga = Convert.ToBase64String(Encoding.UTF8.GetBytes(datos))
        Using h As New HMACSHA256(Encoding.UTF8.GetBytes(clave))
            Return carga & "." & Convert.ToBase64String(h.ComputeHash(Encoding.UTF8.GetBytes(carga)))
        End Using
    End Function
End Class
