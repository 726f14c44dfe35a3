' Saves a service, deleting it or inserting/updating it within getConn and gettrn. When asked, it
' copies the service's price to the contract lines of contracts that are not cancelled, and logs
' each change. DepositoOrden resolves, once per instance, the work-order warehouse from a branch
' parameter. After each save, the shared service enumeration list is cleared.
Option Compare Text
Imports modEntities
Public Class ClsServicios
    Inherits ClsMain

    ''' <summary>
    ''' Variable de tipo modEntities.servicio
    ''' </summary>
    Private _Servicio As modEntities.servicio
    Private _DepositoOrden As modEntities.deposito
    ''' <summary>
    ''' Destinada a venta o compra de los servicios
    ''' </summary>
    Public Property Servicio() As modEntities.servicio
        Get
            If _Servicio Is Nothing Then
                _Servicio = New modEntities.servicio
            End If
            Return _Servicio
        End Get
        Set(ByVal Value As modEntities.servicio)
            _Servicio = Value
        End Set
    End Property

    Public ReadOnly Property DepositoOrden As deposito
        Get
            ' The result is cached on first read. If the parameter is missing, not numeric, zero
            ' or not found in lst_Deposito, an empty deposito is cached and the parameter is not
            ' read again.
            If _DepositoOrden Is Nothing Then
                _DepositoOrden = New deposito
                Dim id_deposito = parametro.GetValor("DEPOSITO ORDEN TRABAJO", "0", "Identificador del depósito donde se colocan los productos de stock asociados a una orden de trabajo.", ClsVariablesSesion.Instancia.Sucursal.id)
                If IsNumeric(id_deposito) AndAlso CInt(id_deposito) > 0 Then
                    Dim resul = modEntities.ClsEnumerados.Instancia.lst_Deposito.Find(Function(x) x.id = CInt(id_deposito))
                    If resul IsNot Nothing Then
                        _DepositoOrden = resul
                    End If
                End If
            End If

            Return _DepositoOrden
        End Get
    End Property

    ''' <summary>
    ''' Instancia una lista de modEntities.servicio
    ''' </summary>
    Private _lstServicio As List(Of modEntities.servicio)
    ''' <summary>
    ''' Lista de servicios
    ''' </summary>
    Public Property lstServicio() As List(Of modEntities.servicio)
        Get
            If _lstServicio Is Nothing Then
                _lstServicio = New List(Of modEntities.servicio)
            End If
            Return _lstServicio
        End Get
        Set(ByVal Value As List(Of modEntities.servicio))
            _lstServicio = Value
        End Set
    End Property

    Public Sub PersistirServicio(Optional ActualizarContradosServicios As Boolean = False)
        With Servicio
            ' Under Option Compare Text, "d" also marks the service for deletion.
            If .EstadoFila = "D" Then
                .Delete(getConn, gettrn)
            Else
                .InsertUpdate(getConn, gettrn)
                If ActualizarContradosServicios Then
                    For Each item In modEntities.contrato_servicio.FillListByServicio(.id, getConn)
                        ' Contracts for which vBaja(Nothing) returns True are skipped, so their
                        ' lines keep the old price.
                        If Not item.Contrato.vBaja(Nothing) Then
                            ' Captures the old price before it is overwritten, using the service's
                            ' description when the line has none. For a line priced 100 and a new
                            ' price of 120, the message reads "Precio Ant.: $100. Precio Act.:
                            ' $120.".
                            Dim resul_desc_antes As String = String.Format("Servicio: {0}. Precio Ant.: ${1}. Precio Act.: ${2}. ", If(item.descripcion <> "", item.descripcion, item.Servicio.descripcion), item.importe, .importe)
                            item.importe = .importe
                            item.Update(getConn, gettrn)
                            Dim detalle As String = String.Format("MODIFICACION PRECIO SERVICIO CONTRATO {0}. Fecha {1}. ", item.Contrato.numero, modEntities.ClsVariablesSesion.Instancia.FechaHora)
                            detalle += resul_desc_antes

                            ' The log is tied to the contract id, with the contract and service
                            ' ids as extra keys, and is written in the same transaction as the
                            ' price update.
                            Dim log As New log("MODIFICACION PRECIO SERVICIO CONTRATO", "contrato", item.Contrato.id, detalle)
                            log.setAdicional("contrato_id", CStr(item.Contrato.id))
                            log.setAdicional("contrato_servicio_servicio_id", CStr(item.servicio_id))
                            log.Insert(getConn, gettrn)
                        End If
                    Next
                End If
            End If
        End With
        ' Runs after deletes and saves alike, so the next use of the enumeration does not get the
        ' earlier service list.
        modEntities.ClsEnumerados.Instancia.lstServicio = Nothing
    End Sub

End Class
