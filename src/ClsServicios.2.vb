' Manages a single service being edited and persists it through ClsMain's connection and
' transaction. It can optionally copy the new price to each linked contract line whose contract
' has vBaja false, logging each change. DepositoOrden resolves, once per instance, the deposit
' configured for work orders in the current branch. After each persist, the shared service list in
' ClsEnumerados is set to Nothing.
Option Compare Text

Imports modEntities

Public Class ClsServicios
    Inherits ClsMain

    Private _Servicio As servicio
    Public Property Servicio As servicio
        Get
            If _Servicio Is Nothing Then
                _Servicio = New servicio()
            End If
            Return _Servicio
        End Get
        Set(value As servicio)
            _Servicio = value
        End Set
    End Property
    Private _DepositoOrden As modEntities.deposito
    ''' <summary>
    ''' Cached after the first read. It falls back to an empty deposito when the parameter is
    ''' non-numeric, not above zero, or names an id missing from the shared deposit list, so it
    ''' never returns Nothing.
    ''' </summary>
    Public ReadOnly Property DepositoOrden As modEntities.deposito
        Get
            If _DepositoOrden Is Nothing Then
                _DepositoOrden = New modEntities.deposito
                Dim DepositoOrdenId As String = modEntities.parametro.GetValor("DEPOSITO ORDEN TRABAJO", "0", "Identificador del depósito donde se colocan los productos de stock asociados a una orden de trabajo.", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                If IsNumeric(DepositoOrdenId) AndAlso CInt(DepositoOrdenId) > 0 Then
                    Dim DepOrden As modEntities.deposito = modEntities.ClsEnumerados.Instancia.lst_Deposito.Find(Function(x) x.id = CInt(DepositoOrdenId))
                    If Not DepOrden Is Nothing Then
                        _DepositoOrden = DepOrden
                    End If
                End If
            End If
            Return _DepositoOrden
        End Get
    End Property
    Private _lstServicio As List(Of servicio)
    Public Property lstServicio As List(Of servicio)
        Get
            If _lstServicio Is Nothing Then
                _lstServicio = New List(Of servicio)
            End If

            Return _lstServicio
        End Get
        Set(value As List(Of servicio))
            _lstServicio = value
        End Set
    End Property

    ''' <summary>
    ''' Rows marked with EstadoFila "D" are deleted, and all others are inserted or updated. When
    ''' requested, the new importe is then copied to the contract lines with a log entry. For
    ''' example, a line at 100 repriced to 120 logs "Precio Ant.: $100. Precio Act.: $120.".
    ''' </summary>
    Public Sub PersistirServicio(Optional ByVal ActualizarContradosServicios As Boolean = False)
        Dim ser As servicio = Servicio
        If ser.EstadoFila = "D" Then
            ser.Delete(Me.getConn, Me.gettrn)
        Else
            ser.InsertUpdate(Me.getConn, Me.gettrn)
            If ActualizarContradosServicios Then
                For Each ContServ As modEntities.contrato_servicio In modEntities.contrato_servicio.FillListByServicio(ser.id, Me.getConn)
                    If Not ContServ.Contrato.vBaja Then
                        ' Mensaje is built before the assignment below, so it captures the old
                        ' importe.
                        Dim Mensaje As String = String.Format("Servicio: {0}. Precio Ant.: ${1}. Precio Act.: ${2}. ", If(ContServ.descripcion <> "", ContServ.descripcion, ContServ.Servicio.descripcion), ContServ.importe, ser.importe)
                        ContServ.importe = ser.importe
                        ContServ.Update(Me.getConn, Me.gettrn)

                        Dim txt As String = String.Format("MODIFICACION PRECIO SERVICIO CONTRATO {0}. Fecha {1}. ", ContServ.Contrato.numero, modEntities.ClsVariablesSesion.Instancia.FechaHora)
                        txt += Mensaje
                        Dim nlog As New modEntities.log("MODIFICACION PRECIO SERVICIO CONTRATO", "contrato", ContServ.Contrato.id, txt)
                        nlog.setAdicional("contrato_id", ContServ.Contrato.id)
                        nlog.setAdicional("contrato_servicio_servicio_id", ContServ.servicio_id)
                        nlog.Insert(Me.getConn, Me.gettrn)
                    End If
                Next
            End If
        End If
        ser = Nothing
        ' Runs after both the delete path and the save path.
        modEntities.ClsEnumerados.Instancia.lstServicio = Nothing
    End Sub

End Class
