' Keeps one working entity of each kind used by several maintenance screens (payment forms, client
' states, deposits, sectors, branches, expense types, accounts, parameters, combos, product
' calculation types) along with lists for them. Each save routine writes its entity through that
' entity's Insert, Update or Delete, passing the connection and transaction inherited from
' ClsMain. It then applies the same change to a cached list in ClsEnumerados.Instancia, the
' session branch or a local list. The operation is chosen either from the EstadoFila code ("N",
' "U", "D") or from whether id is zero. With Option Compare Text those code comparisons ignore
' case. Only PersistirDeposito and SaveSector start and commit a transaction themselves; the other
' routines pass whatever gettrn returns.
Option Compare Text
Imports modEntities

Public Class ClsVarios
    Inherits ClsMain

    Private _Profesion As profesion
    Private _Ocupacion As ocupacion

    Private _TipoProdCalculo As tipo_producto_calculo

    ''' <summary>
    ''' Like most entity properties here, the getter creates an empty instance on first read, so
    ''' reading it never yields Nothing. Setting it to Nothing just makes the next read create a
    ''' fresh empty one.
    ''' </summary>
    Public Property TipoProdCalculo() As tipo_producto_calculo
        Get
            If IsNothing(_TipoProdCalculo) = True Then
                _TipoProdCalculo = New tipo_producto_calculo
            End If
            Return _TipoProdCalculo
        End Get
        Set(value As tipo_producto_calculo)
            _TipoProdCalculo = value
        End Set
    End Property
    Private _ComboProducto As combo_producto
    Public Property ComboProducto() As combo_producto
        Get
            If IsNothing(_ComboProducto) = True Then
                _ComboProducto = New combo_producto
            End If
            Return _ComboProducto
        End Get
        Set(value As combo_producto)
            _ComboProducto = value
        End Set
    End Property
    Private _Combo As combo
    Public Property Combo() As combo
        Get
            If IsNothing(_Combo) = True Then
                _Combo = New combo
            End If
            Return _Combo
        End Get
        Set(value As combo)
            _Combo = value
        End Set
    End Property
    Private _Parametro As parametro
    Public Property Parametro() As parametro
        Get
            If IsNothing(_Parametro) = True Then _Parametro = New parametro
            Return _Parametro
        End Get
        Set(ByVal value As parametro)
            _Parametro = value
        End Set
    End Property
    Private _Cuenta As cuenta
    Public Property Cuenta() As cuenta
        Get
            If IsNothing(_Cuenta) = True Then _Cuenta = New cuenta
            Return _Cuenta
        End Get
        Set(ByVal value As cuenta)
            _Cuenta = value
        End Set
    End Property

    Private _Zona As zona
    Public Property Zona() As zona
        Get
            If (IsNothing(_Zona)) Then
                _Zona = New zona
            End If
            Return _Zona
        End Get
        Set(value As zona)
            _Zona = value
        End Set
    End Property
    Private _Vehiculo As vehiculo

    Public Property Vehiculo() As vehiculo
        Get
            If (IsNothing(_Vehiculo)) Then
                _Vehiculo = New vehiculo
            End If
            Return _Vehiculo
        End Get
        Set(value As vehiculo)
            _Vehiculo = value
        End Set
    End Property

    Private _cliEstado As estado

    Public Property cliEstado() As estado
        Get
            If IsNothing(_cliEstado) Then _cliEstado = New estado
            Return _cliEstado
        End Get
        Set(ByVal value As estado)
            _cliEstado = value
        End Set
    End Property

    Private _FormaPago As forma_pago
    Public Property FormaPago() As forma_pago
        Get
            If IsNothing(_FormaPago) = True Then _FormaPago = New forma_pago
            Return _FormaPago
        End Get
        Set(value As forma_pago)
            _FormaPago = value
        End Set
    End Property
    Private _lstProdStock As List(Of producto_stk)
    Public Property lstProdStock As List(Of producto_stk)
        Get
            If (_lstProdStock Is Nothing) Then
                _lstProdStock = New List(Of producto_stk)
            End If
            Return _lstProdStock
        End Get
        Set(value As List(Of producto_stk))
            _lstProdStock = value
        End Set
    End Property
    Private _lstFormaPago As List(Of forma_pago)
    Public Property lstFormaPago() As List(Of forma_pago)
        Get
            If IsNothing(_lstFormaPago) = True Then
                _lstFormaPago = New List(Of forma_pago)
                ' Built from the shared Formas_Pago cache, sorted by orden. ToList makes a
                ' separate list, so the Add and Remove in PersistirFormaPago change only this
                ' copy, not the cache.
                _lstFormaPago = (From f In ClsEnumerados.Instancia.Formas_Pago Order By f.orden).ToList
            End If
            Return _lstFormaPago
        End Get
        Set(ByVal value As List(Of forma_pago))
            _lstFormaPago = value
        End Set
    End Property
    Private _lstCombo As List(Of combo)
    Public Property lstCombo() As List(Of combo)
        Get
            If IsNothing(_lstCombo) = True Then _lstCombo = New List(Of combo)
            Return _lstCombo
        End Get
        Set(ByVal value As List(Of combo))
            _lstCombo = value
        End Set
    End Property

    'Sucursal
    Private _lstSucursal As List(Of sucursal)

    Public Property lstSucursal() As List(Of sucursal)
        Get
            If IsNothing(_lstSucursal) Then
                _lstSucursal = New List(Of sucursal)
                ' Copied with ToList, so SaveSucursal's Add affects this list only and not
                ' ClsEnumerados.Instancia.lst_Sucursal.
                _lstSucursal = (From s In ClsEnumerados.Instancia.lst_Sucursal Select s).ToList
            End If
            Return _lstSucursal
        End Get
        Set(ByVal value As List(Of sucursal))
            _lstSucursal = value
        End Set
    End Property
    ''' <summary>
    ''' "N" inserts the parameter and also adds it to the shared parameter cache; "U" only updates;
    ''' any other state does nothing.
    ''' </summary>
    Public Sub SaveParametro()

        With Me.Parametro
            If .EstadoFila = "N" Then
                .Insert(Me.getConn, Me.gettrn)
                ClsEnumerados.Instancia.lst_Parametros.Add(Me.Parametro)
            ElseIf .EstadoFila = "U" Then
                .Update(Me.getConn, Me.gettrn)
            End If
        End With
    End Sub
#Region "cliente"
    ''' <summary>
    ''' A zero id means the state has never been saved, so it is inserted and receives the id that
    ''' Insert returns; otherwise the existing row is updated.
    ''' </summary>
    Public Sub SaveClienteEstado()
        Try
            If (cliEstado.id = 0) Then
                cliEstado.id = cliEstado.Insert(Me.getConn, Me.gettrn)

            Else
                cliEstado.Update(Me.getConn, Me.gettrn)

            End If

            MsgBox("Se ha guardado con exito")
            ' Clears the shared Estados cache after a successful save so it no longer holds the
            ' set from before the change. If Insert or Update throws, control goes straight to the
            ' Catch, the error message is shown and the cache is left as it was.
            ClsEnumerados.Instancia.Estados = Nothing
        Catch
            MsgBox("Se ha ocurrido un error al intentar guardar los datos")

        End Try


    End Sub
#End Region
#Region "Modulo de Formas de Pago"
    ''' <summary>
    ''' A zero id inserts the record and appends it to lstFormaPago. A positive id either deletes it
    ''' (removing it from the list) when EstadoFila is "D", or updates it otherwise. A negative id
    ''' does nothing.
    ''' </summary>
    Public Sub PersistirFormaPago()
        With Me.FormaPago
            If .id = 0 Then

                .id = .Insert(Me.getConn, Me.gettrn)
                lstFormaPago.Add(Me.FormaPago)
            ElseIf .id > 0 Then
                If .EstadoFila = "D" Then
                    .Delete(Me.getConn, Me.gettrn)
                    lstFormaPago.Remove(Me.FormaPago)
                Else
                    .Update(Me.getConn, Me.gettrn)
                End If
            End If
        End With
    End Sub

#End Region
    ''' <summary>
    ''' Lists only the users linked to the given branch by joining the user cache with the branch's
    ''' user-branch links on user id. A user linked more than once appears once per link. The box
    ''' shows the usuario text and uses entidad_id as the value.
    ''' </summary>
    Public Sub FillcbxbyUsuario(ByRef cbx As ComboBox, sucursal As sucursal)
        With cbx
            .DisplayMember = "usuario"
            .ValueMember = "entidad_id"
            .DataSource = (From u In ClsEnumerados.Instancia.lst_Usuario
                           Join us In sucursal.lst_UsuarioSucursal On u.id Equals us.usuario_id
                           Select u).ToList
        End With
    End Sub
#Region "Modulo de Despositos"
    Private _Deposito As deposito

    ''' <summary>
    ''' Unlike most properties here, this one is not created on demand, so it stays Nothing until
    ''' assigned. PersistirDeposito needs it set first.
    ''' </summary>
    Public Property Deposito() As deposito
        Get
            Return _Deposito
        End Get
        Set(value As deposito)
            _Deposito = value
        End Set
    End Property

    Private _LstDeposito As List(Of deposito)

    Public Property LstDeposito() As List(Of deposito)
        Get
            If IsNothing(_LstDeposito) Then
                _LstDeposito = New List(Of deposito)
            End If
            Return _LstDeposito
        End Get
        Set(value As List(Of deposito))
            _LstDeposito = value
        End Set
    End Property
    ''' <summary>
    ''' Runs inside its own transaction. A new deposit is inserted, and its returned id is then used
    ''' to insert a deposito_entidad row tying it to the session branch's entidad_id. Both inserts
    ''' commit together, and any exception rolls both back, shows the message and returns False.
    ''' </summary>
    Public Function PersistirDeposito() As Boolean
        IniciarTrn()
        Try

            If Me.Deposito.EstadoFila = "N" Then
                Me.Deposito.id = Deposito.Insert(Me.getConn, Me.gettrn)
                Dim dp As New deposito_entidad With {.entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id, .deposito_id = Me.Deposito.id}
                dp.Insert(Me.getConn, Me.gettrn)
                ' The "N" branch commits and returns here, so it never reaches the second Commit
                ' below.
                gettrn.Commit()
                Return True
            ElseIf Me.Deposito.EstadoFila = "U" Then
                Deposito.Update(Me.getConn, Me.gettrn)
            End If
            ' Reached for "U" and for any other state. With any other state nothing was written,
            ' so this commits an empty transaction and the function reports True.
            gettrn.Commit()
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "modulo sector"
    Private _Sector As sector

    Public Property Sector() As sector
        Get
            If (IsNothing(_Sector)) Then
                _Sector = New sector
            End If
            Return _Sector
        End Get
        Set(value As sector)
            _Sector = value
        End Set
    End Property
    Private _Sucursal As sucursal

    Public Property Sucursal() As sucursal
        Get
            If (IsNothing(_Sucursal)) Then
                _Sucursal = New sucursal
            End If
            Return _Sucursal
        End Get
        Set(value As sucursal)
            _Sucursal = value
        End Set
    End Property
    ''' <summary>
    ''' The sector is stamped with the session branch id before the transaction opens, so the branch
    ''' is set even if the save later fails.
    ''' </summary>
    Public Function SaveSector() As Boolean
        Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        Try
            IniciarTrn()

            If Sector.EstadoFila = "N" Then
                Sector.Insert(Me.getConn, Me.gettrn)
                ' A new sector goes into both the global sector cache and the session branch's own
                ' list, so the lookups in FindSectores see it without reloading.
                ClsEnumerados.Instancia.lst_Sector.Add(Sector)
                ClsVariablesSesion.Instancia.Sucursal.lst_Sector.Add(Sector)
            ElseIf Sector.EstadoFila = "U" Then
                Sector.Update(Me.getConn, Me.gettrn)
            End If
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' No return type is declared, so the result comes back as Object, holding a List(Of sector) in
    ''' both branches.
    ''' </summary>
    Public Function FindSectores(sector As String)
        If sector.Length = 0 Then
            ' An empty filter returns a new list holding every sector of the session branch.
            Return (From s In ClsVariablesSesion.Instancia.Sucursal.lst_Sector Select s).ToList
        Else
            ' Case-insensitive substring match on nombre. For example, a filter of "DEP" keeps a
            ' sector named "Depósito central", because both sides are lowered before Contains.
            Return ClsVariablesSesion.Instancia.Sucursal.lst_Sector.Where(Function(s) s.nombre.ToLower().Contains(sector.ToLower())).ToList
        End If
    End Function


#End Region

#Region "Sucursal"
    ''' <summary>
    ''' Only "N" inserts and adds to lstSucursal. Every other EstadoFila value, "D" included, takes
    ''' the Update path. The transaction passed is whatever gettrn currently returns.
    ''' </summary>
    Public Sub SaveSucursal()
        If Me.Sucursal.EstadoFila = "N" Then
            Me.Sucursal.Insert(Me.getConn, Me.gettrn)
            Me.lstSucursal.Add(Me.Sucursal)
        Else
            Me.Sucursal.Update(Me.getConn, Me.gettrn)
        End If

    End Sub
#End Region
#Region "modulo Gasto"
    Private _GastoTipo As gasto_tipo
    Public Property GastoTipo() As gasto_tipo
        Get
            If IsNothing(_GastoTipo) = True Then _GastoTipo = New gasto_tipo
            Return _GastoTipo
        End Get
        Set(ByVal value As gasto_tipo)
            _GastoTipo = value
        End Set
    End Property
    Private _lstGastoTipo As List(Of gasto_tipo)
    Public Property lstGastoTipo() As List(Of gasto_tipo)
        Get
            If IsNothing(_lstGastoTipo) = True Then _lstGastoTipo = New List(Of gasto_tipo)
            Return _lstGastoTipo
        End Get
        Set(ByVal value As List(Of gasto_tipo))
            _lstGastoTipo = value
        End Set
    End Property
    Private _lstCuenta As List(Of cuenta)
    Public Property lstCuenta() As List(Of cuenta)
        Get
            If IsNothing(_lstCuenta) = True Then _lstCuenta = New List(Of cuenta)
            Return _lstCuenta
        End Get
        Set(ByVal value As List(Of cuenta))
            _lstCuenta = value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same id/EstadoFila rules as PersistirFormaPago. Zero inserts and appends, a
    ''' positive id deletes on "D" and updates otherwise, and a negative id is ignored.
    ''' </summary>
    Public Sub Persistir_Gasto_tipo()
        With Me.GastoTipo
            If .id = 0 Then

                .id = .Insert(Me.getConn, Me.gettrn)
                lstGastoTipo.Add(Me.GastoTipo)
            ElseIf .id > 0 Then
                If .EstadoFila = "D" Then
                    .Delete(Me.getConn, Me.gettrn)
                    lstGastoTipo.Remove(Me.GastoTipo)
                Else
                    .Update(Me.getConn, Me.gettrn)
                End If

            End If
        End With


    End Sub
    Public Sub Find_Gasto_tipo(desc As String)

        ' With an empty filter, the property is set to the shared lst_Gasto_tipo list itself, not
        ' a copy. Add and Remove in Persistir_Gasto_tipo then change that cache directly.
        Me.lstGastoTipo = Nothing
        If desc <> "" Then
            ' A type matches when its own descripcion or its account's descripcion contains the
            ' text, ignoring case. For example, "luz" matches a type described "Luz" as well as
            ' one whose account is "Servicios luz y gas".
            Me.lstGastoTipo = ClsEnumerados.Instancia.lst_Gasto_tipo.Where(Function(t) t.descripcion.ToLower.Contains(desc.ToLower) Or t.Cuenta.descripcion.ToLower.Contains(desc.ToLower())).ToList
        Else
            Me.lstGastoTipo = ClsEnumerados.Instancia.lst_Gasto_tipo
        End If

    End Sub
    Public Sub Find_Cuenta(desc As String)
        ' Clear empties the list currently held, and the next line then replaces it with a new
        ' filtered list. Any other reference to the old list is therefore left empty.
        Me.lstCuenta.Clear()
        ' The match ignores case because both sides are uppercased. An empty desc keeps every
        ' account, since every string contains the empty string.
        Me.lstCuenta = ClsEnumerados.Instancia.Cuentas.Where(Function(c) c.descripcion.ToUpper.Contains(desc.ToUpper)).ToList


    End Sub

#End Region
#Region "Combo"
    Public Sub CargarCombos()
        ' Fills lstCombo from the database through the working Combo's FillList, using only the
        ' connection, and replaces whatever the list held before.
        Me.lstCombo = Combo.FillList(Me.getConn)
    End Sub
#End Region

#Region "Calculo de productos"
    ''' <summary>
    ''' "N" inserts and adds to the shared product calculation cache, "U" updates, and "D" deletes
    ''' and removes from that cache. Any other state writes nothing.
    ''' </summary>
    Public Sub PersistirTipoCalculoProd()
        If Me.TipoProdCalculo.EstadoFila = "N" Then
            Me.TipoProdCalculo.Insert(Me.getConn, Me.gettrn)
            ClsEnumerados.Instancia.lstTipoProductoCalculo.Add(Me.TipoProdCalculo)
        ElseIf Me.TipoProdCalculo.EstadoFila = "U" Then
            Me.TipoProdCalculo.Update(Me.getConn, Me.gettrn)

        ElseIf Me.TipoProdCalculo.EstadoFila = "D" Then
            Me.TipoProdCalculo.Delete(Me.getConn, Me.gettrn)
            ClsEnumerados.Instancia.lstTipoProductoCalculo.Remove(Me.TipoProdCalculo)

        End If

    End Sub

#End Region



    ''' <summary>
    ''' These par- and sal- members, along with parLst, parTipoDato and parQueMostrar, are plain
    ''' value holders with no logic. No method in this class reads or writes them.
    ''' </summary>
    Private _parMensaje As String
    Property parMensaje() As String
        Get
            Return _parMensaje
        End Get
        Set(ByVal Value As String)
            _parMensaje = Value
        End Set
    End Property

    Private _parDatoDefectoTxt As String
    Property parDatoDefectoTxt() As String
        Get
            Return _parDatoDefectoTxt
        End Get
        Set(ByVal Value As String)
            _parDatoDefectoTxt = Value
        End Set
    End Property

    Private _parNombreTxt As String
    Property parNombreTxt() As String
        Get
            Return _parNombreTxt
        End Get
        Set(ByVal Value As String)
            _parNombreTxt = Value
        End Set
    End Property

    Private _parNombreCbx As String
    Property parNombreCbx() As String
        Get
            Return _parNombreCbx
        End Get
        Set(ByVal Value As String)
            _parNombreCbx = Value
        End Set
    End Property
    Private _parIdDefecto As Integer
    Property parIdDefecto() As Integer
        Get
            Return _parIdDefecto
        End Get
        Set(ByVal Value As Integer)
            _parIdDefecto = Value
        End Set
    End Property

    Private _parValueM As String
    Property parValueM() As String
        Get
            Return _parValueM
        End Get
        Set(ByVal Value As String)
            _parValueM = Value
        End Set
    End Property

    Private _parDisplayM As String
    Property parDisplayM() As String
        Get
            Return _parDisplayM
        End Get
        Set(ByVal Value As String)
            _parDisplayM = Value
        End Set
    End Property

    Public parLst As IList
    Public parTipoDato As Char

    Private _salDatoTxt As String
    Property salDatoTxt() As String
        Get
            Return _salDatoTxt
        End Get
        Set(ByVal Value As String)
            _salDatoTxt = Value
        End Set
    End Property

    Private _salDatoCbx As String
    Property salDatoCbx() As String
        Get
            Return _salDatoCbx
        End Get
        Set(ByVal Value As String)
            _salDatoCbx = Value
        End Set
    End Property
    Private _parQueMostrar As Object
    Property parQueMostrar() As Object
        Get
            Return _parQueMostrar
        End Get
        Set(ByVal Value As Object)
            _parQueMostrar = Value
        End Set
    End Property
End Class
