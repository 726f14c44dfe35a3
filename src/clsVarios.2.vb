' Holds one working entity instance or list each for Parametro, cliEstado, FormaPago, Deposito,
' Sector, Sucursal, GastoTipo, TipoProdCalculo and others, and writes them to the database,
' choosing insert, update or delete from each entity's EstadoFila flag or from whether its id is
' still 0. Every entity and list property except Deposito builds an empty object or list on first
' read, so forms can fill fields before saving. After a write, the methods copy the change into
' the shared ClsEnumerados.Instancia caches or into this class's own lists, and the Find methods
' rebuild those lists by filtering the caches. Only PersistirDeposito and SaveSector start, commit
' and roll back their own transaction through IniciarTrn; the other save methods pass gettrn as
' they find it and never commit it. Option Compare Text makes the EstadoFila and empty-string
' comparisons case-insensitive.
Option Compare Text
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modEntities

''' <summary>
''' The connection and transaction that every save hands to the entities come from getConn and
''' gettrn.
''' </summary>
Public Class ClsVarios
    Inherits modEntities.ClsMain
    '#### variables privadas
    Private _Profesion As Profesion
    Private _Ocupacion As Ocupacion
    Private _cliEstado As Estado
    Private _Cuenta As Cuenta
    Private _Parametro As Parametro
    Private _FormaPago As Forma_pago
    Private _Combo As Combo
    Private _ComboProducto As Combo_producto
    Private _TipoProdCalculo As tipo_producto_calculo
    Private _Zona As zona
    Private _Vehiculo As Vehiculo
    Private _lstProdStock As List(Of Producto_stk)
    Private _lstFormaPago As List(Of Forma_pago)
    Private _lstCombo As List(Of Combo)
    Private _lstSucursal As List(Of sucursal)
    Private _Deposito As Deposito
    Private _LstDeposito As List(Of Deposito)
    Private _Sector As sector
    Private _Sucursal As sucursal
    Private _GastoTipo As Gasto_tipo
    Private _lstGastoTipo As List(Of Gasto_tipo)
    Private _lstCuenta As List(Of Cuenta)

    '#### propiedades
    Public Property TipoProdCalculo As tipo_producto_calculo
        Get
            ' First read creates an empty instance, so callers never get Nothing; assigning
            ' Nothing makes the next read start a fresh one.
            If _TipoProdCalculo Is Nothing Then
                _TipoProdCalculo = New tipo_producto_calculo
            End If
            Return _TipoProdCalculo
        End Get
        Set(value As tipo_producto_calculo)
            _TipoProdCalculo = value
        End Set
    End Property
    Public Property ComboProducto As Combo_producto
        Get
            If _ComboProducto Is Nothing Then
                _ComboProducto = New Combo_producto
            End If
            Return _ComboProducto
        End Get
        Set(value As Combo_producto)
            _ComboProducto = value
        End Set
    End Property
    Public Property Combo As Combo
        Get
            If _Combo Is Nothing Then
                _Combo = New Combo
            End If
            Return _Combo
        End Get
        Set(value As Combo)
            _Combo = value
        End Set
    End Property
    Public Property Parametro As Parametro
        Get
            If _Parametro Is Nothing Then
                _Parametro = New Parametro
            End If
            Return _Parametro
        End Get
        Set(value As Parametro)
            _Parametro = value
        End Set
    End Property
    Public Property Cuenta As Cuenta
        Get
            If _Cuenta Is Nothing Then
                _Cuenta = New Cuenta
            End If
            Return _Cuenta
        End Get
        Set(value As Cuenta)
            _Cuenta = value
        End Set
    End Property
    Public Property Zona As zona
        Get
            If _Zona Is Nothing Then
                _Zona = New zona
            End If
            Return _Zona
        End Get
        Set(value As zona)
            _Zona = value
        End Set
    End Property
    Public Property Vehiculo As Vehiculo
        Get
            If _Vehiculo Is Nothing Then
                _Vehiculo = New Vehiculo
            End If
            Return _Vehiculo
        End Get
        Set(value As Vehiculo)
            _Vehiculo = value
        End Set
    End Property
    Public Property cliEstado As Estado
        Get
            If _cliEstado Is Nothing Then
                _cliEstado = New Estado
            End If
            Return _cliEstado
        End Get
        Set(value As Estado)
            _cliEstado = value
        End Set
    End Property
    Public Property FormaPago As Forma_pago
        Get
            If _FormaPago Is Nothing Then
                _FormaPago = New Forma_pago
            End If
            Return _FormaPago
        End Get
        Set(value As Forma_pago)
            _FormaPago = value
        End Set
    End Property
    Public Property lstProdStock As List(Of Producto_stk)
        Get
            If _lstProdStock Is Nothing Then
                _lstProdStock = New List(Of Producto_stk)
            End If
            Return _lstProdStock
        End Get
        Set(value As List(Of Producto_stk))
            _lstProdStock = value
        End Set
    End Property
    Public Property lstFormaPago As List(Of Forma_pago)
        Get
            If _lstFormaPago Is Nothing Then
                _lstFormaPago = New List(Of Forma_pago)
                ' The empty list is replaced at once by a new list sorted by orden, so Add and
                ' Remove in PersistirFormaPago change this copy, not
                ' ClsEnumerados.Instancia.Formas_Pago.
                _lstFormaPago = ClsEnumerados.Instancia.Formas_Pago.OrderBy(Function(f) f.orden).ToList
            End If
            Return _lstFormaPago
        End Get
        Set(value As List(Of Forma_pago))
            _lstFormaPago = value
        End Set
    End Property
    Public Property lstCombo As List(Of Combo)
        Get
            If _lstCombo Is Nothing Then
                _lstCombo = New List(Of Combo)
            End If
            Return _lstCombo
        End Get
        Set(value As List(Of Combo))
            _lstCombo = value
        End Set
    End Property
    Public Property lstSucursal As List(Of sucursal)
        Get
            If _lstSucursal Is Nothing Then
                _lstSucursal = New List(Of sucursal)
                ' The identity Select plus ToList makes a separate list, so SaveSucursal adds to
                ' this copy only, not to lst_Sucursal.
                _lstSucursal = ClsEnumerados.Instancia.lst_Sucursal.Select(Function(s) s).ToList
            End If
            Return _lstSucursal
        End Get
        Set(value As List(Of sucursal))
            _lstSucursal = value
        End Set
    End Property
    '#### funciones Publicas
    Public Sub SaveParametro()
        With Parametro
            ' "N" inserts and "U" updates; any other flag writes nothing. Because of Option
            ' Compare Text, "n" also counts as new.
            If .EstadoFila = "N" Then
                .Insert(getConn, gettrn)
                ' The Insert result is not kept as the id here; the object itself is added to the
                ' shared parameter list.
                ClsEnumerados.Instancia.lst_Parametros.Add(Parametro)
            ElseIf .EstadoFila = "U" Then
                .Update(getConn, gettrn)
            End If
        End With
    End Sub
    Public Sub SaveClienteEstado()
        Try
            ' An id of 0 marks a new row, and the value Insert returns becomes its id.
            If cliEstado.id = 0 Then
                cliEstado.id = cliEstado.Insert(getConn, gettrn)

            Else
                cliEstado.Update(getConn, gettrn)
            End If

            MsgBox("Se ha guardado con exito")
            ' The shared Estados cache is dropped only after a successful save; on failure it is
            ' left as it was.
            ClsEnumerados.Instancia.Estados = Nothing
        Catch
            ' Any exception is swallowed after this message, so callers cannot tell whether the
            ' save worked.
            MsgBox("Se ha ocurrido un error al intentar guardar los datos")

        End Try

    End Sub
    Public Sub PersistirFormaPago()
        With FormaPago
            ' A negative id matches neither branch, so nothing is written; for example id -1 is
            ' ignored.
            If .id = 0 Then
                .id = .Insert(getConn, gettrn)
                lstFormaPago.Add(FormaPago)
            ElseIf .id > 0 Then
                ' Deletion only applies to rows that already exist; every other flag on an
                ' existing row updates it.
                If .EstadoFila = "D" Then
                    .Delete(getConn, gettrn)
                    lstFormaPago.Remove(FormaPago)
                Else
                    .Update(getConn, gettrn)
                End If

            End If
        End With
    End Sub
    ''' <summary>
    ''' Lists only the users whose id appears in the branch's lst_UsuarioSucursal. Because this is a
    ''' join, a user linked twice shows up twice.
    ''' </summary>
    Public Sub FillcbxbyUsuario(ByRef cbx As ComboBox, sucursal As sucursal)
        With cbx
            ' DisplayMember and ValueMember are set before DataSource, so the combo binds once
            ' with the right members.
            .DisplayMember = "usuario"
            .ValueMember = "entidad_id"
            .DataSource = (From u In ClsEnumerados.Instancia.lst_Usuario
                           Join us In sucursal.lst_UsuarioSucursal
                           On u.id Equals us.usuario_id
                           Select u).ToList
        End With
    End Sub
    '-------------------------deposito-------------------------------------
    Public Property Deposito As Deposito
        Get
            ' Unlike most properties here, nothing is created on read, so Deposito must be
            ' assigned before PersistirDeposito runs. Otherwise the With below throws, and the
            ' catch rolls back.
            Return _Deposito
        End Get
        Set(value As Deposito)
            _Deposito = value
        End Set
    End Property

    Public Property LstDeposito As List(Of Deposito)
        Get
            If _LstDeposito Is Nothing Then
                _LstDeposito = New List(Of Deposito)
            End If
            Return _LstDeposito
        End Get
        Set(value As List(Of Deposito))
            _LstDeposito = value
        End Set
    End Property

    Public Function PersistirDeposito() As Boolean
        ' IniciarTrn is outside the Try, so a failure to start the transaction reaches the caller
        ' instead of the message box.
        IniciarTrn()
        Try
            Dim de As deposito_entidad
            With Deposito
                ' A new deposit is inserted first so its id can be written into the
                ' deposito_entidad row that links it to the session branch's entidad_id. Both
                ' inserts share one transaction, so a failed link insert also undoes the deposit.
                If .EstadoFila = "N" Then
                    .id = .Insert(getConn, gettrn)
                    de = New deposito_entidad
                    de.entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
                    de.deposito_id = Deposito.id
                    de.Insert(getConn, gettrn)
                    gettrn.Commit()
                    Return True
                ElseIf .EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                End If
            End With
            ' Reached for "U" and for any other flag; with no write done, the commit just closes
            ' the transaction and True is still returned.
            gettrn.Commit()
            Return True
        Catch ex As Exception
            ' Any error undoes every write made in this call, shows the exception text and reports
            ' False.
            gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function
    '#########################################################################  sector
    Public Property Sector As sector
        Get
            If _Sector Is Nothing Then
                _Sector = New sector
            End If
            Return _Sector
        End Get
        Set(value As sector)
            _Sector = value
        End Set
    End Property

    Public Property Sucursal As sucursal
        Get
            If _Sucursal Is Nothing Then
                _Sucursal = New sucursal
            End If
            Return _Sucursal
        End Get
        Set(value As sucursal)
            _Sucursal = value
        End Set
    End Property

    Public Function SaveSector() As Boolean
        ' The sector is always tied to the session branch, and this happens before the
        ' transaction, so the object keeps the id even if the save fails.
        Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        Try
            IniciarTrn()
            With Sector
                If .EstadoFila = "N" Then
                    .Insert(getConn, gettrn)
                    ' A new sector goes into both the global sector cache and the session branch's
                    ' own list, so FindSectores sees it without a reload.
                    ClsEnumerados.Instancia.lst_Sector.Add(Sector)
                    ClsVariablesSesion.Instancia.Sucursal.lst_Sector.Add(Sector)
                ElseIf .EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                End If
            End With
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Return False
        End Try


    End Function
    '-----------------------------------------------------------------------
    Public Function FindSectores(ByVal sector As String)

        ' An empty filter returns a copy of all of the session branch's sectors. Otherwise
        ' matching is a case-insensitive substring: "nor" matches "Deposito Norte". The function
        ' has no declared type, so callers receive the list as Object.
        If sector.Length = 0 Then
            Return ClsVariablesSesion.Instancia.Sucursal.lst_Sector.Select(Function(s) s).ToList
        Else
            Return ClsVariablesSesion.Instancia.Sucursal.lst_Sector.Where(Function(s) s.nombre.ToLower.Contains(sector.ToLower)).ToList
        End If

    End Function

    '---------------------------------------------------------sucursal------------------------------
    Public Sub SaveSucursal()
        ' Any flag other than "N", including an unset one, leads to an update, unlike
        ' SaveParametro which ignores unknown flags.
        With Sucursal
            If .EstadoFila = "N" Then
                .Insert(getConn, gettrn)
                lstSucursal.Add(Sucursal)
            Else
                .Update(getConn, gettrn)
            End If
        End With
    End Sub

    '------------------------------------------------------------Gasto_tipo----------
    Public Property GastoTipo As Gasto_tipo
        Get
            If _GastoTipo Is Nothing Then
                _GastoTipo = New Gasto_tipo
            End If
            Return _GastoTipo
        End Get
        Set(value As Gasto_tipo)
            _GastoTipo = value
        End Set
    End Property

    Public Property lstGastoTipo As List(Of Gasto_tipo)
        Get
            If _lstGastoTipo Is Nothing Then
                _lstGastoTipo = New List(Of Gasto_tipo)
            End If
            Return _lstGastoTipo
        End Get
        Set(value As List(Of Gasto_tipo))
            _lstGastoTipo = value
        End Set
    End Property

    Public Property lstCuenta As List(Of Cuenta)
        Get
            If _lstCuenta Is Nothing Then
                _lstCuenta = New List(Of Cuenta)
            End If
            Return _lstCuenta
        End Get
        Set(value As List(Of Cuenta))
            _lstCuenta = value
        End Set
    End Property

    Public Sub Persistir_Gasto_tipo()

        With GastoTipo
            If .id = 0 Then
                .id = .Insert(getConn, gettrn)
                ' After Find_Gasto_tipo with an empty filter, lstGastoTipo is the shared cache
                ' list itself, so this Add and the Remove below also change
                ' ClsEnumerados.Instancia.lst_Gasto_tipo. After a filtered search they change only
                ' the copy.
                lstGastoTipo.Add(GastoTipo)
            ElseIf .id > 0 Then
                If .EstadoFila = "D" Then
                    .Delete(getConn, gettrn)
                    lstGastoTipo.Remove(GastoTipo)
                Else
                    .Update(getConn, gettrn)
                End If
            End If
        End With

    End Sub

    Public Sub Find_Gasto_tipo(ByVal desc As String)
        ' Both branches below assign the list, so the getter's lazy creation never runs here.
        lstGastoTipo = Nothing

        If desc <> "" Then
            ' Matches on the type's own descripcion or its Cuenta's descripcion, ignoring case. Or
            ' evaluates both sides, so every entry needs a non-null Cuenta.
            lstGastoTipo = (ClsEnumerados.Instancia.lst_Gasto_tipo.Where(Function(t) t.descripcion.ToLower.Contains(desc.ToLower) Or t.Cuenta.descripcion.ToLower.Contains(desc.ToLower))).ToList
        Else
            ' The shared list is assigned without copying, so later edits to lstGastoTipo reach
            ' the cache.
            lstGastoTipo = ClsEnumerados.Instancia.lst_Gasto_tipo
        End If


    End Sub
    '---------------------------------------------------------------------------------
    Public Sub Find_Cuenta(ByVal desc As String)

        ' Clear empties the old list object, which anything still holding it will see. The list is
        ' then replaced by a new filtered one: "caja" matches "CAJA CHICA", and an empty desc
        ' matches every cuenta because Contains("") is true.
        lstCuenta.Clear()
        lstCuenta = (ClsEnumerados.Instancia.Cuentas.Where(Function(c) c.descripcion.ToUpper.Contains(desc.ToUpper))).ToList

    End Sub
    Public Sub CargarCombos()
        ' Reading Combo first creates an empty instance if needed, and its FillList loads the
        ' whole list through the connection, replacing lstCombo.
        lstCombo = Combo.FillList(getConn)

    End Sub


    Public Sub PersistirTipoCalculoProd()
        ' "N", "U" and "D" each write and keep lstTipoProductoCalculo in step; any other flag does
        ' nothing.
        If TipoProdCalculo.EstadoFila = "N" Then
            TipoProdCalculo.Insert(getConn, gettrn)
            ClsEnumerados.Instancia.lstTipoProductoCalculo.Add(TipoProdCalculo)
        ElseIf TipoProdCalculo.EstadoFila = "U" Then
            TipoProdCalculo.Update(getConn, gettrn)
        ElseIf TipoProdCalculo.EstadoFila = "D" Then
            TipoProdCalculo.Delete(getConn, gettrn)
            ' Remove drops the first element equal to this instance; if it is not in the cache,
            ' nothing changes.
            ClsEnumerados.Instancia.lstTipoProductoCalculo.Remove(TipoProdCalculo)
        End If
    End Sub

    ''' <summary>
    ''' These values carry no logic in this class; they are plain auto-properties, except parLst and
    ''' parTipoDato below, which are public fields.
    ''' </summary>
    Public Property parMensaje As String
    Public Property parDatoDefectoTxt As String
    Public Property parNombreTxt As String
    Public Property parNombreCbx As String
    Public Property parIdDefecto As Integer
    Public Property parValueM As String
    Public Property parDisplayM As String
    Public parLst As IList
    Public parTipoDato As Char
    Public Property salDatoTxt As String
    Public Property salDatoCbx As String
    Public Property parQueMostrar As Object
End Class
