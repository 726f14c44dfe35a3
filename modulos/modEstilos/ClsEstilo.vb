Imports System.ComponentModel
Imports modEntities

''' <summary>
''' El estilo común de las pantallas: colores del formulario y de sus grillas, colores con nombre
''' para resaltar controles, y las teclas rápidas de los botones.
''' </summary>
Public Class ClsEstilo

    Public Shared ReadOnly ColorFondo As Color = Color.WhiteSmoke
    Public Shared ReadOnly ColorEncabezado As Color = Color.SteelBlue
    Public Shared ReadOnly ColorFilaAlterna As Color = Color.AliceBlue
    Public Shared ReadOnly ColorSeleccion As Color = Color.LightSteelBlue

    ''' <summary>Los colores que AplicarPropiedad conoce por su nombre.</summary>
    Public Shared ReadOnly Colores As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase) From {
        {"SEMAFORO_VERDE", Color.ForestGreen}, {"SEMAFORO_ROJO", Color.Firebrick}, {"SEMAFORO_AZUL", Color.RoyalBlue},
        {"SEMAFORO_AMARILLO", Color.DarkGoldenrod}, {"ColorResaltado", Color.DarkBlue}, {"ColorResaltado2", Color.DarkRed},
        {"ColorFondo", ColorFondo}, {"ColorEncabezado", ColorEncabezado}}

    ''' <summary>Tecla de cada acción de AddHotKey.</summary>
    Public Shared ReadOnly TeclasAccion As New Dictionary(Of String, Keys)(StringComparer.OrdinalIgnoreCase) From {
        {"NUEVO", Keys.F2}, {"BUSCAR", Keys.F3}, {"BUSCAR2", Keys.F5}, {"ACCION 1", Keys.F6}, {"ACCION 2", Keys.F7},
        {"GUARDAR", Keys.F10}, {"CERRAR", Keys.Escape}}

    Private ReadOnly _sesion As ClsVariablesSesion
    Private ReadOnly _hotKeys As New Dictionary(Of Form, Dictionary(Of Keys, Component))
    Private ReadOnly _ayuda As New ToolTip

    Public Sub New(Optional sesion As ClsVariablesSesion = Nothing)
        _sesion = If(sesion, ClsVariablesSesion.Instancia)
    End Sub

#Region "Estilo"
    ''' <summary>Aplica el estilo al formulario y a todos sus controles.</summary>
    Public Shared Sub AplicarEstilo(frm As Form, sesion As ClsVariablesSesion)
        If frm Is Nothing Then Return
        frm.BackColor = ColorFondo
        AplicarAControles(frm)
    End Sub

    ''' <summary>Aplica el estilo al formulario; con soloFormulario no toca sus controles.</summary>
    Public Sub AplicarEstilo(frm As Form, Optional soloFormulario As Boolean = False)
        If frm Is Nothing Then Return
        frm.BackColor = ColorFondo
        If Not soloFormulario Then AplicarAControles(frm)
    End Sub

    Private Shared Sub AplicarAControles(padre As Control)
        For Each c As Control In padre.Controls
            Dim dgv = TryCast(c, DataGridView)
            If dgv IsNot Nothing Then EstiloGrilla(dgv)
            AplicarAControles(c)
        Next
    End Sub

    Public Shared Sub EstiloGrilla(dgv As DataGridView)
        ' Una grilla con columnas diseñadas muestra sólo ésas, no una más por cada propiedad de lo que lista;
        ' la que ya está unida a una lista (no a un BindingSource del diseñador) generó sus columnas de ella.
        If dgv.Columns.Count > 0 AndAlso (dgv.DataSource Is Nothing OrElse TypeOf dgv.DataSource Is BindingSource) Then dgv.AutoGenerateColumns = False
        dgv.EnableHeadersVisualStyles = False
        dgv.BackgroundColor = Color.White
        dgv.ColumnHeadersDefaultCellStyle.BackColor = ColorEncabezado
        dgv.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        dgv.AlternatingRowsDefaultCellStyle.BackColor = ColorFilaAlterna
        dgv.DefaultCellStyle.SelectionBackColor = ColorSeleccion
        dgv.DefaultCellStyle.SelectionForeColor = Color.Black
    End Sub

    ''' <summary>Pone en la propiedad del control (por ejemplo ForeColor) el color de nombre <paramref name="clave"/>.</summary>
    Public Shared Sub AplicarPropiedad(ctl As Control, propiedad As String, clave As String)
        Dim color As Color
        If Not Colores.TryGetValue(clave, color) Then color = Color.FromName(clave)
        Dim p = ctl.GetType.GetProperty(propiedad)
        If p IsNot Nothing AndAlso p.PropertyType Is GetType(Color) Then p.SetValue(ctl, color)
    End Sub

    ''' <summary>La combinación que alterna el modo prueba de las pantallas: Ctrl+Mayús+P.</summary>
    Public Shared Function PresionoPrueba(e As KeyEventArgs) As Boolean
        Return e.Control AndAlso e.Shift AndAlso e.KeyCode = Keys.P
    End Function
#End Region

#Region "Teclas rápidas"
    ''' <summary>Con True, el formulario atiende sus teclas rápidas; con False deja de hacerlo y las olvida.</summary>
    Public Sub ManejarKeyDown(frm As Form, activar As Boolean)
        If frm Is Nothing Then Return
        RemoveHandler frm.KeyDown, AddressOf Form_KeyDown
        If activar Then
            frm.KeyPreview = True
            AddHandler frm.KeyDown, AddressOf Form_KeyDown
            If Not _hotKeys.ContainsKey(frm) Then _hotKeys(frm) = New Dictionary(Of Keys, Component)
        Else
            _hotKeys.Remove(frm)
        End If
    End Sub

    ''' <summary>Registra las teclas de los botones habituales del contenedor: buscar, guardar o aceptar, y cerrar o salir.</summary>
    Public Sub HotKeysBasicas(contenedor As Control, frm As Form)
        For Each btn In Botones(contenedor)
            Dim n = btn.Name.ToLower
            If n.StartsWith("btnbuscar") Then
                AddHotKey(frm, btn, "BUSCAR", btn.Text)
            ElseIf n.StartsWith("btnguardar") OrElse n = "btnaceptar" Then
                AddHotKey(frm, btn, "GUARDAR", btn.Text)
            ElseIf n = "btncerrar" OrElse n = "btnsalir" Then
                AddHotKey(frm, btn, "CERRAR", btn.Text)
            End If
        Next
    End Sub

    Private Shared Iterator Function Botones(padre As Control) As IEnumerable(Of Button)
        For Each c As Control In padre.Controls
            If TypeOf c Is Button Then Yield DirectCast(c, Button)
            For Each b In Botones(c)
                Yield b
            Next
        Next
    End Function

    ''' <summary>La tecla de la acción pulsa el botón o ítem de menú; su ayuda muestra la descripción y la tecla.</summary>
    Public Sub AddHotKey(frm As Form, boton As Component, accion As String, descripcion As String)
        Dim tecla As Keys
        If frm Is Nothing OrElse Not TeclasAccion.TryGetValue(accion, tecla) Then Return
        If Not _hotKeys.ContainsKey(frm) Then ManejarKeyDown(frm, True)
        _hotKeys(frm)(tecla) = boton
        Dim texto = $"{descripcion} ({tecla})"
        If TypeOf boton Is ToolStripItem Then
            DirectCast(boton, ToolStripItem).ToolTipText = texto
        ElseIf TypeOf boton Is Control Then
            _ayuda.SetToolTip(DirectCast(boton, Control), texto)
        End If
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs)
        Dim teclas As Dictionary(Of Keys, Component) = Nothing
        Dim boton As Component = Nothing
        If Not _hotKeys.TryGetValue(DirectCast(sender, Form), teclas) OrElse Not teclas.TryGetValue(e.KeyData, boton) Then Return
        If TypeOf boton Is ToolStripItem AndAlso DirectCast(boton, ToolStripItem).Enabled Then
            DirectCast(boton, ToolStripItem).PerformClick()
        ElseIf TypeOf boton Is Button AndAlso DirectCast(boton, Button).Enabled AndAlso DirectCast(boton, Button).Visible Then
            DirectCast(boton, Button).PerformClick()
        Else
            Return
        End If
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub
#End Region

End Class
