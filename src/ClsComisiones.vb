' Computes commission figures for one invoice line, grouped by either rubro or servicio as chosen
' by ComisionTipo. Amount properties total the credit side of the ledger entries in
' LstLibroDiario. They pick entries either by the root of their account or by account id lists
' filled from ClsEnumerados when the object is created. Sales, bonuses and surcharges are then
' grossed up with the line's IVA and suntuario rates. Derived totals such as vVtaFacturada and
' vUtilidad combine those cached amounts, while vComision applies the rate to vSubTotalLinea.
' ComisionTipo, LstLibroDiario, FacturaLinea and the matching Rubro or Servicio must be set before
' any amount is read, and Option Compare Text makes the ComisionTipo tests case-insensitive.
Option Compare Text

Imports modEntities
Public Class ClsComisiones
    Inherits ClsMain

#Region "[ PROPIEDADES ]"
    Private _Comision As comision
    Public Property Comision() As comision
        Get
            ' Lazily creates an empty comision so vComisionStr and vComision can read rates
            ' without a null check; reading the property therefore never returns Nothing.
            If _Comision Is Nothing Then _Comision = New comision
            Return _Comision
        End Get
        Set(ByVal value As comision)
            _Comision = value
        End Set
    End Property

    Public Property ComisionServicio As comision_servicio
    Public Property ComisionRubro As comision_rubro

    Public Property Rubro As rubro
    Public Property Servicio As servicio

    Private _ListaPrecio As lista_precio
    Public Property ListaPrecio As lista_precio
        Get
            If _ListaPrecio Is Nothing Then _ListaPrecio = New lista_precio
            Return _ListaPrecio
        End Get
        Set(value As lista_precio)
            _ListaPrecio = value
        End Set
    End Property

    Private _vSubtotalLinea As Decimal
    Public Property vSubTotalLinea() As Decimal
        Get
            Return _vSubtotalLinea
        End Get
        Set(ByVal value As Decimal)
            _vSubtotalLinea = value
        End Set
    End Property

    Public Property LstLibroDiario As List(Of libro_diario)
    Public Property FacturaLinea As factura_linea
    Public Property Factura As factura
    Public Property ComisionTipo As String
    Public Property Orden As Integer
    ''' <summary>
    ''' Shows the percentage when positive, otherwise the fixed amount in the current culture's
    ''' currency format, otherwise an empty string; e.g. porcentaje 5 gives "5%".
    ''' </summary>
    Public ReadOnly Property vComisionStr As String
        Get
            Dim ComisionTexto As String = ""
            If Comision.porcentaje > 0 Then
                ComisionTexto = Comision.porcentaje & "%"
            ElseIf Comision.fijo > 0 Then
                ComisionTexto = String.Format("{0:C2}", Comision.fijo)
            End If
            Return ComisionTexto
        End Get

    End Property


    ''' <summary>
    ''' Cache for vVenta where zero also means not yet computed, so a sale that really totals zero
    ''' is summed again on every read; the other Decimal caches below work the same way.
    ''' </summary>
    Private _vVenta As Decimal
    Public ReadOnly Property vVenta() As Decimal
        Get
            If _vVenta = 0 Then
                If ComisionTipo = "RUBRO" And _vVenta = 0 Then
                    ' Takes credit amounts of entries whose account shares a root with the income
                    ' account of the rubro (or servicio below), leaving out surcharge accounts so
                    ' those are counted in vRecargo.
                    _vVenta = LstLibroDiario.Sum(Function(x) IIf(x.Cuenta.getRoot.id = Rubro.Cuenta.vCuentaIngreso.getRoot.id And Not _lstCuentasRec.Contains(x.cuenta_id), x.v_ImporteAcreedor, 0))
                ElseIf ComisionTipo = "SERVICIO" Then
                    _vVenta = LstLibroDiario.Sum(Function(x) IIf(x.Cuenta.getRoot.id = Servicio.Cuenta.vCuentaIngreso.getRoot.id And Not _lstCuentasRec.Contains(x.cuenta_id), x.v_ImporteAcreedor, 0))
                End If

                ' Tax is added only when IVA is positive, so suntuario is never applied on its
                ' own; e.g. 100 with IVA 22 and suntuario 10 becomes 100 + 22 + 10 = 132.
                If FacturaLinea.iva > 0 Then
                    Dim Iva As Decimal = _vVenta * (FacturaLinea.iva / 100)
                    Dim Suntuario As Decimal

                    If FacturaLinea.suntuario > 0 Then
                        Suntuario = _vVenta * (FacturaLinea.suntuario / 100)
                    End If

                    _vVenta += Iva + Suntuario
                End If

            End If
            Return _vVenta
        End Get
    End Property

    Private _vBonificacion As Decimal
    Public ReadOnly Property vBonificacion() As Decimal
        Get
            If _vBonificacion = 0 Then
                ' Bonus entries are those posted to the accounts of the promotions selected in
                ' _lstCuentasBonif.
                _vBonificacion = LstLibroDiario.Sum(Function(x) IIf(_lstCuentasBonif.Contains(x.cuenta_id), x.v_ImporteAcreedor, 0))

                If FacturaLinea.iva > 0 Then
                    Dim Iva As Decimal = _vBonificacion * (FacturaLinea.iva / 100)
                    Dim Suntuario As Decimal

                    If FacturaLinea.suntuario > 0 Then
                        Suntuario = _vBonificacion * (FacturaLinea.suntuario / 100)
                    End If

                    _vBonificacion += Iva + Suntuario
                End If

                ' When the line carries an invoice-level promotion add-on, each free line of the
                ' invoice (price 0, nonzero bonus, linked promotion) adds its amount from
                ' get_vAdicPromocionFactura, with the sign flipped on a credit note.
                If FacturaLinea.vLstNombresAdicionales.Exists(Function(x) x.StartsWith(modEntities.factura_linea.vNombreAdicPromocionFactura)) Then

                    For Each l In FacturaLinea.Factura.lst_FacturaLinea.Where(Function(fl As factura_linea) fl.precio = 0 And fl.bonificacion <> 0 And fl.promocion_linea_id > 0).ToList
                        _vBonificacion += IIf(FacturaLinea.Factura.tipo_factura = "NOTA DE CREDITO", -1, 1) * FacturaLinea.get_vAdicPromocionFactura(l.promocion_linea_id)
                    Next

                End If
            End If
            Return _vBonificacion
        End Get
    End Property

    Private _vRecargo As Decimal
    Public ReadOnly Property vRecargo() As Decimal
        Get
            If _vRecargo = 0 Then
                ' Surcharges come from the promotions' surcharge accounts and are grossed up with
                ' the same IVA and suntuario rule as vVenta.
                _vRecargo = LstLibroDiario.Sum(Function(x) IIf(_lstCuentasRec.Contains(x.cuenta_id), x.v_ImporteAcreedor, 0))
                If FacturaLinea.iva > 0 Then
                    Dim Iva As Decimal = _vRecargo * (FacturaLinea.iva / 100)
                    Dim Suntuario As Decimal

                    If FacturaLinea.suntuario > 0 Then
                        Suntuario = _vRecargo * (FacturaLinea.suntuario / 100)
                    End If

                    _vRecargo += Iva + Suntuario
                End If
            End If
            Return _vRecargo
        End Get
    End Property

    ''' <summary>
    ''' Nullable so that a zero interest is cached too; it stays Nothing while FacturaLinea is
    ''' unset.
    ''' </summary>
    Private _vInteres As Decimal?
    Public ReadOnly Property vInteres() As Decimal
        Get
            If _vInteres Is Nothing Then
                If FacturaLinea IsNot Nothing Then _vInteres = FacturaLinea.interes
            End If
            Return _vInteres
        End Get
    End Property

    Public ReadOnly Property vVtaFacturada() As Decimal
        Get
            ' Invoiced sale adds surcharges and interest on top of the net sale computed in
            ' vVtaNeta.
            Return vVenta + vBonificacion + vRecargo + vInteres
        End Get
    End Property
    Public ReadOnly Property vVtaNeta() As Decimal
        Get
            Return vVenta + vBonificacion
        End Get
    End Property
    Private _vImpuesto As Decimal
    Public ReadOnly Property vImpuesto() As Decimal
        Get
            If _vImpuesto = 0 Then
                ' Sums credit amounts on the accounts of DEBITO taxes; unlike the sales amounts it
                ' is not grossed up with IVA.
                _vImpuesto = LstLibroDiario.Sum(Function(x) IIf(_lstCuentasImp.Contains(x.cuenta_id), x.v_ImporteAcreedor, 0))
            End If
            Return _vImpuesto
        End Get
    End Property

    Private _vCosto As Decimal
    Public ReadOnly Property vCosto() As Decimal
        Get
            If _vCosto = 0 Then
                If ComisionTipo = "RUBRO" Then
                    ' Cost entries are those sharing a root with the vCuentaACobrar account of the
                    ' rubro or servicio; the total is added as it stands in vUtilidad.
                    _vCosto = LstLibroDiario.Sum(Function(x) IIf(x.Cuenta.getRoot.id = Rubro.Cuenta.vCuentaACobrar.getRoot.id, x.v_ImporteAcreedor, 0))
                ElseIf ComisionTipo = "SERVICIO" Then
                    _vCosto = LstLibroDiario.Sum(Function(x) IIf(x.Cuenta.getRoot.id = Servicio.Cuenta.vCuentaACobrar.getRoot.id, x.v_ImporteAcreedor, 0))
                End If
            End If
            Return _vCosto
        End Get
    End Property

    Public ReadOnly Property vUtilidad() As Decimal
        Get
            ' Net sale plus cost minus taxes; e.g. net 132, cost 20 and tax 10 give 142.
            Return vVtaNeta + vCosto - vImpuesto
        End Get
    End Property
    Public ReadOnly Property vComision() As Decimal
        Get
            ' A nonzero percentage takes precedence over the fixed amount; e.g. subtotal 200 at 5%
            ' gives 10. The base is vSubTotalLinea, not a ledger total, so the caller must set it
            ' first.
            If Comision.porcentaje <> 0 Then
                Return vSubTotalLinea * (Comision.porcentaje / 100)
            Else
                Return Comision.fijo
            End If
        End Get
    End Property


    ''' <summary>
    ''' id, porcentaje and nombre read ComisionRubro or ComisionServicio rather than Rubro, Servicio
    ''' or Comision, so those must be set as well; an unknown ComisionTipo yields 0 or an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property id As Integer
        Get
            Dim vID As Integer
            If ComisionTipo = "RUBRO" Then
                vID = ComisionRubro.rubro_id
            ElseIf ComisionTipo = "SERVICIO" Then
                vID = ComisionServicio.servicio_id
            End If
            Return vID
        End Get
    End Property
    Public ReadOnly Property porcentaje As Decimal
        Get
            If ComisionTipo = "RUBRO" Then
                Return ComisionRubro.Comision.porcentaje
            ElseIf ComisionTipo = "SERVICIO" Then
                Return ComisionServicio.Comision.porcentaje
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property nombre As String
        Get
            If ComisionTipo = "RUBRO" Then
                Return ComisionRubro.Rubro.v_NombreRubrosPadres
            ElseIf ComisionTipo = "SERVICIO" Then
                Return ComisionServicio.Servicio.descripcion
            Else
                Return ""
            End If

        End Get
    End Property

#End Region

    ''' <summary>
    ''' These account lists are built once per instance, at construction, from
    ''' ClsEnumerados.Instancia; Distinct drops repeated account ids.
    ''' </summary>
    Private ReadOnly _lstCuentasImp = (From i In modEntities.ClsEnumerados.Instancia.lst_impuesto
                                       Where i.tipo = "DEBITO"
                                       Select i.cuenta_id).Distinct.ToList
    ''' <summary>
    ''' A promotion is selected when its fecha_fin equals the default value for its type or is after
    ''' FechaHoy; the same filter feeds the surcharge list.
    ''' </summary>
    Private ReadOnly _lstCuentasBonif = (From i In modEntities.ClsEnumerados.Instancia.lstPromocion
                                         Where (i.fecha_fin = modEntities.dbCOLUMNS.getDefaultValue(i.fecha_fin.GetType) Or i.fecha_fin > FechaHoy)
                                         Select i.cuenta_id).Distinct.ToList
    Private ReadOnly _lstCuentasBoniftest = (From i In modEntities.ClsEnumerados.Instancia.lstPromocion
                                             Where (i.fecha_fin = modEntities.dbCOLUMNS.getDefaultValue(i.fecha_fin.GetType) Or i.fecha_fin > FechaHoy)
                                             Select i).Distinct.ToList
    Private ReadOnly _lstCuentasRec = (From i In modEntities.ClsEnumerados.Instancia.lstPromocion
                                       Where (i.fecha_fin = modEntities.dbCOLUMNS.getDefaultValue(i.fecha_fin.GetType) Or i.fecha_fin > FechaHoy)
                                       Select i.cuenta_recargo_id).Distinct.ToList

    ''' <summary>
    ''' Keeps services whose tipo, upper-cased and split on commas, has a part equal to
    ''' COMISIONABLE.
    ''' </summary>
    Private lstCuentasServicio = (From s In modEntities.ClsEnumerados.Instancia.lstServicio
                                  Where s.tipo.ToUpper.Split(",").Contains("COMISIONABLE")
                                 ).ToList

End Class
