' Picks the point of sale used to issue a "FACTURA" for a separate guarantee, and declares two
' nested property holders. The candidate list comes from the cash box in the current session when
' cash control is in use, or otherwise from the branch's list. Only the first candidate by orden
' is checked for fiscal readiness. Results return as a pto_vta, and failures are reported through
' a ByRef message. clsCobertura and RubroInfo only store values that other code assigns and reads.
Imports modEntities
Imports modStock
Imports System.Data.Entity
Imports modFiscal
Imports modWebServices
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses
Imports modImagenes
Imports System.Security.Cryptography
Imports modTesoreria
Imports modEntidad
Imports modPermisos
Imports System.Runtime.CompilerServices
Imports modEntrada
Imports modEcom
Imports MySql.Data.MySqlClient
Imports modLogistica

Partial Public Class ClsFacturaVta
    Inherits ClsMain


    ''' <summary>
    ''' Returns the lowest-orden pto_vta whose conciliado equals the argument and whose nomComp is
    ''' "FACTURA". On failure it returns Nothing and writes a reason into strError. On success
    ''' strError is left as the caller passed it, so callers should test the return value rather
    ''' than the message.
    ''' </summary>
    Public Function ObtenerPtoVtaFacturaGarantiaSeparada(conciliada As Boolean, Optional ByRef strError As String = "") As pto_vta
        Dim lstPtoVta As List(Of pto_vta)

        ' Chooses the source of candidates. With cash control, only points linked to the session's
        ' open cash box are eligible. Without it, every point of the branch is eligible.
        If caja.UsaControlDeCaja() Then
            ' Depends on ClsVariablesSesion.Instancia.CajaOperacion.Caja being set, and reaches
            ' each point through the link's Pto_vta navigation.
            lstPtoVta = (From cpv In ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta
                         Where cpv.Pto_vta.conciliado = conciliada AndAlso cpv.Pto_vta.nomComp = "FACTURA"
                         Order By cpv.Pto_vta.orden
                         Select cpv.Pto_vta).ToList
        Else
            ' There is no Select clause, so the query yields the pto_vta items themselves,
            ' matching the type of the other branch.
            lstPtoVta = (From pt In ClsEnumerados.Instancia.lstPtoVtaSucursal
                         Where pt.conciliado = conciliada AndAlso pt.nomComp = "FACTURA"
                         Order By pt.orden).ToList
        End If

        ' An empty list means no point matched both the conciliation flag and the "FACTURA"
        ' comprobante name.
        If lstPtoVta.Any Then
            ' Only First is examined. For example, with matches of orden 1 and 2 where orden 1 is
            ' fiscal and ControlarSiTieneFiscal returns False, the method fails and does not try
            ' orden 2. OrElse skips the fiscal check entirely for non-fiscal points.
            If Not lstPtoVta.First.fiscal OrElse iFiscal.ControlarSiTieneFiscal(lstPtoVta.First.PtoVtaFiscal) Then
                Return lstPtoVta.First
            Else
                ' The message names the point by its vNro so the user can tell which fiscal point
                ' failed its check.
                strError = String.Format("El Pto. Vta. {0} no se inicializó correctamente.", lstPtoVta.First.vNro)
            End If
        Else
            strError = "No se encontró un punto de venta válido para realizar esta operación."
        End If

        ' Reached from both failure branches, after strError has been set.
        Return Nothing
    End Function

    ''' <summary>
    ''' Private holder that pairs a factura and one of its lines with a zone code, a person's name,
    ''' a brand description, several customer counts, a portfolio total and a coverage percentage.
    ''' Its properties only get and set their fields, with no calculation or checks.
    ''' </summary>
    Private Class clsCobertura
        Private _Factura As factura
        Private _FacturaLinea As factura_linea
        Private _vCodZona As String
        Private _vApeyNomV As String
        Private _vMarcaDesc As String
        Private _vCantClieCCAnt As Decimal
        Private _vCantClieSCAnt As Decimal
        Private _vCantClieAlta As Decimal
        Private _vCantNClieCCAnt As Decimal
        Private _vCantNClieSCAnt As Decimal
        Private _vCantNClieAlta As Decimal
        Private _vTotalCartera As Decimal
        ''' <summary>
        ''' Stored as given. Nothing in this class derives it from the count or cartera fields.
        ''' </summary>
        Private _vPorcCobertura As Decimal
        Private _vCantClieZona As Decimal
        Private _vCantClieNoZona As Decimal
        Private _vCantClieSCompra As Decimal

        Public Property Factura() As factura
            Get
                Return _Factura
            End Get
            Set(ByVal value As factura)
                _Factura = value
            End Set
        End Property

        Public Property FacturaLinea() As factura_linea
            Get
                Return _FacturaLinea
            End Get
            Set(ByVal value As factura_linea)
                _FacturaLinea = value
            End Set
        End Property

        Public Property vCodZona() As String
            Get
                Return _vCodZona
            End Get
            Set(ByVal value As String)
                _vCodZona = value
            End Set
        End Property

        Public Property vApeyNomV() As String
            Get
                Return _vApeyNomV
            End Get
            Set(ByVal value As String)
                _vApeyNomV = value
            End Set
        End Property

        Public Property vMarcaDesc() As String
            Get
                Return _vMarcaDesc
            End Get
            Set(ByVal value As String)
                _vMarcaDesc = value
            End Set
        End Property

        Public Property vCantClieCCAnt() As Decimal
            Get
                Return _vCantClieCCAnt
            End Get
            Set(ByVal value As Decimal)
                _vCantClieCCAnt = value
            End Set
        End Property

        Public Property vCantClieSCAnt() As Decimal
            Get
                Return _vCantClieSCAnt
            End Get
            Set(ByVal value As Decimal)
                _vCantClieSCAnt = value
            End Set
        End Property

        Public Property vCantClieAlta() As Decimal
            Get
                Return _vCantClieAlta
            End Get
            Set(ByVal value As Decimal)
                _vCantClieAlta = value
            End Set
        End Property

        Public Property vCantNClieCCAnt() As Decimal
            Get
                Return _vCantNClieCCAnt
            End Get
            Set(ByVal value As Decimal)
                _vCantNClieCCAnt = value
            End Set
        End Property

        Public Property vCantNClieSCAnt() As Decimal
            Get
                Return _vCantNClieSCAnt
            End Get
            Set(ByVal value As Decimal)
                _vCantNClieSCAnt = value
            End Set
        End Property

        Public Property vCantNClieAlta() As Decimal
            Get
                Return _vCantNClieAlta
            End Get
            Set(ByVal value As Decimal)
                _vCantNClieAlta = value
            End Set
        End Property

        Public Property vTotalCartera() As Decimal
            Get
                Return _vTotalCartera
            End Get
            Set(ByVal value As Decimal)
                _vTotalCartera = value
            End Set
        End Property

        Public Property vPorcCobertura() As Decimal
            Get
                Return _vPorcCobertura
            End Get
            Set(ByVal value As Decimal)
                _vPorcCobertura = value
            End Set
        End Property

        Public Property vCantClieZona() As Decimal
            Get
                Return _vCantClieZona
            End Get
            Set(ByVal value As Decimal)
                _vCantClieZona = value
            End Set
        End Property

        Public Property vCantClieNoZona() As Decimal
            Get
                Return _vCantClieNoZona
            End Get
            Set(ByVal value As Decimal)
                _vCantClieNoZona = value
            End Set
        End Property

        Public Property vCantClieSCompra() As Decimal
            Get
                Return _vCantClieSCompra
            End Get
            Set(ByVal value As Decimal)
                _vCantClieSCompra = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Public holder that groups a comision_id with a description, a target (objetivo), a sales
    ''' amount (venta) and the rubro list they apply to. Any comparison of venta against objetivo is
    ''' left to the code using it.
    ''' </summary>
    Public Class RubroInfo
        Private _comision_id As Integer
        Private _descripcion As String
        Private _objetivo As Decimal
        Private _venta As Decimal
        ''' <summary>
        ''' Stays Nothing until a list is assigned, so callers must set rubros before enumerating or
        ''' adding to it.
        ''' </summary>
        Private _rubros As List(Of rubro)

        Public Property comision_id() As Integer
            Get
                Return _comision_id
            End Get
            Set(ByVal value As Integer)
                _comision_id = value
            End Set
        End Property

        Public Property descripcion() As String
            Get
                Return _descripcion
            End Get
            Set(ByVal value As String)
                _descripcion = value
            End Set
        End Property

        Public Property objetivo() As Decimal
            Get
                Return _objetivo
            End Get
            Set(ByVal value As Decimal)
                _objetivo = value
            End Set
        End Property

        Public Property venta() As Decimal
            Get
                Return _venta
            End Get
            Set(ByVal value As Decimal)
                _venta = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the same list instance that was stored, so changes made through the getter
        ''' affect this object.
        ''' </summary>
        Public Property rubros() As List(Of rubro)
            Get
                Return _rubros
            End Get
            Set(ByVal value As List(Of rubro))
                _rubros = value
            End Set
        End Property
    End Class

End Class
