Imports MySql.Data.MySqlClient
Imports modEntidad
Imports modPermisos
Imports modProduccion
Imports modReportes.FrmReportes
Imports modWebServices
Imports modFunciones
Imports modFiscal
Imports modStock
Imports modTesoreria
Imports modTarjeta
Imports modServicios
Imports Telerik.WinControls.UI
Imports modCuentas.FrmCuentaLista

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    ' Bandera para indicar si se va a mandar llamar el método cerrar desde este formulario u otro lado
    ' Privados para llevar el total del pedido, el pago, y los intereses

    ' Para verificar que el usuario intento guardar, y muestre el ErrorProvider

End Class
