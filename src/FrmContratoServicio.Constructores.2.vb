Imports modEntidad
Imports modEntities
Imports modFiscal
Imports modFunciones


Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

#Region "Variables e instancias"
    ''' <summary>
    ''' Field initializers run before any constructor body, so the constructors can set Cls
    ''' properties even before InitializeComponent.
    ''' </summary>
    Public Cls As ClsContrato = New ClsContrato 'Clase contrato con métodos y propiedades del contrato
    Dim bgsServicios As BindingSource = New BindingSource
    Dim bgsProductos As BindingSource = New BindingSource

#End Region


#Region "Constructores"
    ''' <summary>
    ''' Leaves the shared session and Cls as they already are.
    ''' </summary>
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub
    Public Sub New(clsVarSes As ClsVariablesSesion)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Instancia is shared, so each constructor that takes a session replaces the session for
        ' every other user of ClsVariablesSesion, not just this form.
        ClsVariablesSesion.Instancia = clsVarSes
        ' This constructor starts with no contract, so code reading Cls.Contrato must allow for
        ' Nothing.
        Cls.Contrato = Nothing

    End Sub
    Public Sub New(cli As cliente, varSes As ClsVariablesSesion)

        Cls.Cliente = cli
        Cls.Contrato.Cliente = cli
        ClsVariablesSesion.Instancia = varSes
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub
    Public Sub New(contrato As contrato, varSes As ClsVariablesSesion, Optional renovar As Boolean = False, Optional soloModificarImportes As Boolean = False)

        Cls.Contrato = contrato
        Cls.Cliente = contrato.Cliente
        ' A contract passed in gets row state "U", unlike one built by the other constructors.
        Cls.Contrato.EstadoFila = "U"c
        ' Me is required because the parameter renovar hides the field Renovar (Visual Basic names
        ' ignore case), so without Me the parameter would be assigned to itself and the field
        ' would stay False.
        Me.Renovar = renovar
        soloImportes = soloModificarImportes
        ClsVariablesSesion.Instancia = varSes
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub
#End Region

End Class
