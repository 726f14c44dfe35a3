Imports MySql.Data.MySqlClient

''' <summary>Las listas de uso común leídas una vez por sesión, y los enumerados compartidos.</summary>
Public Class ClsEnumerados
    Private Shared _instancia As ClsEnumerados
    Private ReadOnly _listas As New Dictionary(Of String, Object)

    Public Shared ReadOnly Property Instancia As ClsEnumerados
        Get
            If _instancia Is Nothing Then _instancia = New ClsEnumerados
            Return _instancia
        End Get
    End Property

    ''' <summary>Olvida las listas leídas (se vuelven a leer al pedirlas).</summary>
    Public Sub Limpiar()
        _listas.Clear()
    End Sub

    Private Function Lista(Of T As {TablaDB.ClsEntidadAbstract, New})(nombre As String, where As String, ParamArray valores() As Object) As List(Of T)
        Dim o As Object = Nothing
        If Not _listas.TryGetValue(nombre, o) Then
            o = TablaDB.ClsEntidadAbstract.FillListWhere(Of T)(ClsVariablesSesion.Instancia.getConn, where, valores)
            _listas(nombre) = o
        End If
        Return DirectCast(o, List(Of T))
    End Function

    Private Function Lista(Of T)(nombre As String, cargar As Func(Of List(Of T))) As List(Of T)
        Dim o As Object = Nothing
        If Not _listas.TryGetValue(nombre, o) Then
            o = cargar()
            _listas(nombre) = o
        End If
        Return DirectCast(o, List(Of T))
    End Function

    Private ReadOnly Property SucursalId As Integer
        Get
            Return ClsVariablesSesion.Instancia.Sucursal.id
        End Get
    End Property

    Public ReadOnly Property lst_Parametros As List(Of parametro)
        Get
            Return Lista(Of parametro)("lst_Parametros", "ORDER BY id")
        End Get
    End Property

    Public Enum Acceso
        Sistema
        Usuario
        Administrador
        Publico
        Privado
        Todos
        eUsuario
        SoloLectura
        Instancia
        Ventas
        Sucursal
        Soporte
        Oculto
        eAdministrador
        VTA
        VENTA
        Solo_Lectura_y_Escritura
        Solo_Lectura
        SoloAdministrador
        SUPER_USUARIO_Lectura_Escritura
        SUPER_USUARIO_Lectura
        Programador
        P
        Modulo
        Leer
        Interno
        GlobalEmpresa
        Funcional
        Desarrollador
        Configuraciones
        Configuracion
        CONTABLE_VENTA
        CONSULTA
        AVANZADO
    End Enum

    Public Enum MotivoRefresh
        Nuevo
        Modificar
        Eliminar
        ALTA
        CARGA_FACTURA
        NUEVO_COMPROBANTE
        PREFACTURA_NUEVA
        NUEVO_PEDIDO
        Cobrado
        Eliminado
        Modificado
    End Enum

    Public Enum PermisoDeposito
        Ninguno
        sin_permiso
        Ver_Todos
        VENTA
        TOTAL
        POR_PRODUCTO
        Editable
        DepositoAlCliente
        AnularPrefacturaVenta
        AmbosSinPermiso
    End Enum
End Class
